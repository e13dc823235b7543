// The till's part of the SQL bridge: it creates DorraVo.InterfaceIfSqlImplementation (directly: there is no
// COM here), opens the database (the SQL Server database and server of the command line; the Pervasive
// databases of PARAM.INI in the current folder), passes each operation of the command line and prints the
// answer with its error code, and closes the database.
//   DorraVoExample <database> <server> { <operation> <key number> <record type> <record> <condition> } ...
using System;
using DorraVo;

class Example
{
    static void Main(string[] args)
    {
        IManagedIFSqlInterface ifsql = new InterfaceIfSqlImplementation();
        Console.WriteLine("OpenDatabase: " + ifsql.OpenDatabase(1, args[0], args[1], "", ""));
        for (int i = 2; i + 4 < args.Length; i += 5)
        {
            string answer = ifsql.SqlHandler(int.Parse(args[i]), int.Parse(args[i + 1]), args[i + 2], args[i + 3], args[i + 4]);
            Console.WriteLine(args[i] + " " + args[i + 2] + ": " + answer + " (" + ifsql.GetErrorCode() + ")");
        }
        ifsql.CloseDatabase(0);
    }
}
