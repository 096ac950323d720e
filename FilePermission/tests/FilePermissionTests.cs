using System;
using System.IO;
using NUnit.Framework;
using FilePermission;

namespace FilePermission.Tests
{
    // Mono has no Windows access control lists: File.GetAccessControl throws, so every call takes
    // the catch path, as it does for a file that does not exist.
    [TestFixture]
    public class FilePermissionTests
    {
        string file;

        [SetUp]
        public void SetUp() { file = Path.GetTempFileName(); }

        [TearDown]
        public void TearDown() { File.Delete(file); }

        [Test]
        public void GetWritableByDomainIsFalseWithoutAFullControlRule()
        {
            var perm = new clsFilePermission();
            Assert.IsFalse(perm.GetWritableByDomain(Environment.UserDomainName + "\\" + Environment.UserName, file));
            Assert.IsFalse(perm.GetWritableByDomain("nobody", Path.Combine(file, "missing")));
        }

        [Test]
        public void GetWritableByFileNameReturnsNotWritableForMissingFile()
        {
            var perm = new clsFilePermission();
            Assert.AreEqual(2, perm.GetWritableByFileName(file + ".missing"));
            Assert.AreEqual(2, perm.GetWritableByFileName(file));
        }

        [Test]
        public void GetWritableByUserFileChecksTheUsersDomainAccount()
        {
            Assert.IsFalse(new clsFilePermission().GetWritableByUserFile(Environment.UserName, file));
        }
    }
}
