// Example: creates a licence for the user name and options given on the command line, checks it,
// and prints the serial and checklic's result.
using System;
using galrania;

class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.WriteLine("usage: galrania.Example.exe USERNAME OPTIONS");
            return 2;
        }
        var lic = new cls_mainLic();
        string user = args[0], prog = "N", serial = "", serialCry = "", date = "";
        int options = int.Parse(args[1]);
        lic.createlic(ref user, ref prog, ref serial, ref options, ref date);
        Console.WriteLine("serial:   " + serial);
        int result = lic.checklic(ref user, ref prog, ref serial, ref serialCry, ref options, ref date);
        Console.WriteLine("checklic: " + result);
        return 0;
    }
}
