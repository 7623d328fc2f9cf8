// Stand-in for System.AddIn's AddInAttribute (Mono has no System.AddIn.dll): it marks an
// add-in's entry class, which the host's ReflectionLoader finds by the attribute's full name.
namespace System.AddIn
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class AddInAttribute : Attribute
    {
        public AddInAttribute(string name)
        {
        }
    }
}
