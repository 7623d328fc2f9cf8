// Stand-in for the host's PhotoPaintCore interop types: only the members that the add-ins call.
namespace Cyrofen.Interop.PhotoPaintCore
{
    public interface Application
    {
    }

    public interface DataSourceProxy
    {
        Application Application { get; }
    }

    public interface ICUIDataSourceFactory
    {
        object CreateDataSource(string DataSourceName, DataSourceProxy Proxy);
    }

    public interface ICUIApplication
    {
        void RegisterDataSource(string DataSourceName, ICUIDataSourceFactory Factory, object Listener, bool Flag);
    }
}
