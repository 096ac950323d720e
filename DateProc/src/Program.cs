/*
 * Expects exactly one argument, the settings file, else exits with 1; then parses it, writes the
 * result table and uses OutputProc's retVal as the exit code.
 */
using System;

namespace DateProc
{
    class Program
    {
        [STAThread]
        static void Main(string[] args)

        {
			if (args.GetLength(0) != 1)
			{
				System.Console.WriteLine("Error1:プログラム引数エラー");
				System.Environment.Exit(1);
			}

            string inputFile = args[0];

            // 入力パラメータの取り込み
            Parameter prm = new Parameter(inputFile);

            // 処理
            OutputProc proc = new OutputProc(prm);

            int retVal = 0;

            proc.Output(ref retVal);

            Environment.ExitCode = retVal;
        }
    }
}
