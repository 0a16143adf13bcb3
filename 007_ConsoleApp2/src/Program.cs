/*
 * Passes a fixed arithmetic string to Expression.Eval, ignoring any result, then prints a
 * greeting.
 */
using System;
using ArithParserAndEvaluator;

namespace ConsoleApp2
{
    class Program
    {
        static void Main(string[] args)
        {
            var s = "1600/((1-(1+1/4)^30)/(1-(1+1/4)))";
            Expression.Eval(s);
            Console.WriteLine("Hello, World!");
        }
    }
}
