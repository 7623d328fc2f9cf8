namespace Cyrofen
{
    using System;
    using System.IO;
    using System.AddIn;
    using System.Reflection;

    /// <summary>
    /// In this module we will find out what the addin entry point is for Add-in that will be running in another domain
    /// </summary>
    [Serializable]
    public class ReflectionLoader : MarshalByRefObject
    {
        /// <summary>
        /// This gets the entrypoint from a file that we think has a class marked with the AddIn attribute
        /// </summary>
        /// <param name="file">Absolute path to the file we think contains the AddIn</param>
        /// <returns></returns>
        public string GetEntryPoint(string file)
        {
            // default entrypoint is the main of the assembly file 
            string EntryPoint = Path.GetFileNameWithoutExtension(file) + ".Main";

            // wire up the reflectiononlyassembly resolve handler on the current domain
            AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve += this.ReflectionOnlyAssemblyResolve;
            // Any load or scan failure keeps the default name.
            try
            {
                // Note, in .NET 4.0 we can simply use the Assembly.ReflectionOnlyLoadFrom, prior 
                // we have to setup a Reflectioncontext 
                Assembly asm = Assembly.ReflectionOnlyLoadFrom(file);

                foreach (Type T in asm.GetExportedTypes())
                {
                    foreach (CustomAttributeData cad in CustomAttributeData.GetCustomAttributes(T))
                    {
                        // Attribute types are compared by full name, because the add-in's
                        // reference to the attribute assembly may load separately in the
                        // reflection-only context from the host's own type.
                        if (cad.Constructor.ReflectedType.FullName == typeof(AddInAttribute).FullName)
                        {
                            EntryPoint = T.FullName;
                            // This break leaves only the attribute loop. Later exported types
                            // still scan, so the last marked type wins.
                            break;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            // The handler is detached even when loading failed, because the catch swallows every
            // exception. Without this, each call would leave one more handler on the domain.
            AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve -= this.ReflectionOnlyAssemblyResolve;
            return EntryPoint;
        }

        /// <summary>
        /// this callback is called whenever another assembly is being loaded because another from for our AddIn references it 
        /// we need to load it, but we normalise the Version we are looking for
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        /// <returns></returns>
        internal Assembly ReflectionOnlyAssemblyResolve(object sender, ResolveEventArgs args)
        {
            Assembly retval = null;
            try
            {
                retval = Assembly.ReflectionOnlyLoad(args.Name); // the end host can load it
            }
            catch (FileNotFoundException)
            {
                // we take our versio of assembly (ourselves)
                AssemblyName mycoreassembly = new AssemblyName(Assembly.GetExecutingAssembly().FullName);
                Version myversion = mycoreassembly.Version;

                // what is trying to load has Major = ours & Minor is smaller or equal
                AssemblyName asm = new AssemblyName(args.Name);
                // Only names starting with "Cyrofen." qualify. Every other missing assembly
                // rethrows, so its failure reaches the catch in GetEntryPoint.
                if (asm.Name.StartsWith("Cyrofen.") && asm.Version.Major == myversion.Major && asm.Version.Minor <= myversion.Minor)
                {
                    asm.Version = myversion;
                    // Reflection-only load matches by full display name, so the requested name is
                    // rewritten to the host's version. For example, a request for 2.1 when the
                    // host is 2.3 becomes 2.3; a request for 3.0 or 2.4 is rethrown.
                    retval = Assembly.ReflectionOnlyLoad(asm.FullName);
                }
                else
                {
                    throw;
                }
            }

            return retval;
        }
    }
}
