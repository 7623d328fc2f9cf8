// Stand-in for the host program, not the host itself: for each file it does the host's part in
// starting an add-in. ReflectionLoader finds the entry point in a second AppDomain; the entry
// class is created with a stand-in application, and each data source it registers is created
// through its factory with a stand-in proxy.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using Cyrofen;
using Cyrofen.Interop.PhotoPaintCore;

namespace Host
{
    /// <summary>Stand-in application: it keeps what RegisterDataSource is given.</summary>
    public class StandInApplication : Application, ICUIApplication
    {
        public readonly List<Tuple<string, ICUIDataSourceFactory, object, bool>> DataSources = new List<Tuple<string, ICUIDataSourceFactory, object, bool>>();

        public void RegisterDataSource(string DataSourceName, ICUIDataSourceFactory Factory, object Listener, bool Flag)
        {
            DataSources.Add(Tuple.Create(DataSourceName, Factory, Listener, Flag));
        }
    }

    public class StandInProxy : DataSourceProxy
    {
        public StandInProxy(Application application)
        {
            Application = application;
        }

        public Application Application { get; }
    }

    public static class Program
    {
        public static void Main(string[] files)
        {
            foreach (string file in files)
            {
                string path = Path.GetFullPath(file);
                AppDomain domain = AppDomain.CreateDomain("ReflectionLoader");
                var loader = (ReflectionLoader)domain.CreateInstanceAndUnwrap(typeof(ReflectionLoader).Assembly.FullName, typeof(ReflectionLoader).FullName);
                string entryPoint = loader.GetEntryPoint(path);
                AppDomain.Unload(domain);
                Console.WriteLine(file + ": entry point " + entryPoint);

                Type entryType = null;
                try
                {
                    entryType = Assembly.LoadFrom(path).GetType(entryPoint);
                }
                catch (Exception e) when (e is BadImageFormatException || e is FileNotFoundException)
                {
                }
                ConstructorInfo constructor = entryType?.GetConstructor(new[] { typeof(ICUIApplication) });
                if (constructor == null)
                {
                    continue;
                }

                var application = new StandInApplication();
                constructor.Invoke(new object[] { application });
                foreach (var registered in application.DataSources)
                {
                    object dataSource = registered.Item2.CreateDataSource(registered.Item1, new StandInProxy(application));
                    Console.WriteLine("  data source " + registered.Item1 + ": " + dataSource.GetType().FullName);
                    Console.WriteLine("  DialogContent: " + dataSource.GetType().GetProperty("DialogContent").GetValue(dataSource));
                    ((INotifyPropertyChanged)dataSource).PropertyChanged += (sender, e) => Console.WriteLine("  PropertyChanged: " + e.PropertyName);
                    dataSource.GetType().GetMethod("NotifyPropertyChanged").Invoke(dataSource, new object[] { "DialogContent" });
                }
            }
        }
    }
}
