// Example: calls each public method of clsFilePermission on every path given and prints the results.
using System;
using FilePermission;

class Program
{
    static void Main(string[] args)
    {
        clsFilePermission perm = new clsFilePermission();
        perm.SetDebug(false);
        string account = Environment.UserDomainName + "\\" + Environment.UserName;
        foreach (string path in args)
        {
            Console.WriteLine(path);
            Console.WriteLine("  GetWritableByDomain({0}) = {1}", account, perm.GetWritableByDomain(account, path));
            Console.WriteLine("  GetWritableByFileName = {0}", perm.GetWritableByFileName(path));
            Console.WriteLine("  GetWritableByUserFile({0}) = {1}", Environment.UserName, perm.GetWritableByUserFile(Environment.UserName, path));
        }
    }
}
