/*
 * Checks ReflectionLoader's two public members. GetEntryPoint should name the class marked as the
 * add-in, and otherwise fall back to the file name. ReflectionOnlyAssemblyResolve should answer
 * each request by throwing FileNotFoundException, and the exception's FileName shows which name it
 * ended up asking for.
 */
using System;
using System.IO;
using NUnit.Framework;

namespace Cyrofen.Tests
{
    public class ReflectionLoaderTests
    {
        /// <summary>
        /// The version of the assembly that holds ReflectionLoader; the resolve tests build each
        /// requested name from it.
        /// </summary>
        static readonly Version HostVersion = typeof(ReflectionLoader).Assembly.GetName().Version;

        [Test]
        public void EntryPointIsTheTypeMarkedWithTheAddInAttribute()
        {
            Assert.That(new ReflectionLoader().GetEntryPoint(typeof(TALNENIX.Addon).Assembly.Location), Is.EqualTo("TALNENIX.Addon"));
        }

        [Test]
        public void EntryPointFallsBackToMainOfTheFileName()
        {
            string notAnAssembly = Path.Combine(Path.GetTempPath(), "notes.txt");
            // A text file is not an assembly, so only the file-name fallback can apply: notes.txt
            // gives notes.Main.
            File.WriteAllText(notAnAssembly, "no add-in here");

            Assert.That(new ReflectionLoader().GetEntryPoint(typeof(ReflectionLoaderTests).Assembly.Location), Is.EqualTo("Cyrofen.Tests.Main"));
            Assert.That(new ReflectionLoader().GetEntryPoint(notAnAssembly), Is.EqualTo("notes.Main"));
        }

        [Test]
        public void HostAssemblyOfTheSameMajorAndNoHigherMinorIsAskedForAtTheHostVersion()
        {
            // Build plus 7 and revision 3 differ from the host's, so a FileName at the host
            // version proves the request was rewritten.
            var missing = Assert.Throws<FileNotFoundException>(() => Resolve($"Cyrofen.Missing, Version={HostVersion.Major}.{HostVersion.Minor}.{HostVersion.Build + 7}.3"));

            Assert.That(missing.FileName, Does.StartWith($"Cyrofen.Missing, Version={HostVersion}"));
        }

        /// <summary>
        /// The cases raise the major or the minor by one, or use another name; each request must
        /// come back unchanged.
        /// </summary>
        [TestCase("Cyrofen.Missing", 0, 1)]
        [TestCase("Cyrofen.Missing", 1, 0)]
        [TestCase("Other.Missing", 0, 0)]
        public void OtherAssembliesArePassedOnAsNotFound(string name, int majorStep, int minorStep)
        {
            string asked = $"{name}, Version={HostVersion.Major + majorStep}.{HostVersion.Minor + minorStep}.{HostVersion.Build + 7}.3";

            var missing = Assert.Throws<FileNotFoundException>(() => Resolve(asked));

            Assert.That(missing.FileName, Is.EqualTo(asked));
        }

        static void Resolve(string name)
        {
            // The sender is null, and only the thrown exception is checked.
            new ReflectionLoader().ReflectionOnlyAssemblyResolve(null, new ResolveEventArgs(name));
        }
    }
}
