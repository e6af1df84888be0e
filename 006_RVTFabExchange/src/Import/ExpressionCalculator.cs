/*
 * Evaluates dimension formulas in two independent ways. ExpressionCalculator.Calculate checks the
 * text against a token grammar of numbers, System.Math members and arithmetic symbols, then
 * compiles it into an in-memory method and invokes it, so C# precedence and literal types apply.
 * MathParser splits text on + - * /, resolves each operand as an ImpDimension name or a number,
 * and applies the operators left to right; its constructor runs first, then Check or Evaluate.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Text.RegularExpressions;
using Microsoft.CSharp;

namespace RVTFabExchange.Import
{
    public class ExpressionCalculator
    {
        private ExpressionCalculator() { }

        /// <summary>
        /// Each match must start exactly at the given position and is one token plus surrounding
        /// whitespace: a numeric literal with optional exponent and suffix letters, a Math member
        /// optionally prefixed by System, or one of + - * / % ( ) and comma.
        /// </summary>
        private static readonly Regex formulaToken = new Regex(
            @"\G\s*(?:(?<num>(?:\d+\.?\d*|\.\d+)(?:[eE][+\-]?\d+)?[dDfFmMuUlL]*)|(?:System\s*\.\s*)?Math\s*\.\s*(?<member>[A-Za-z_][A-Za-z0-9_]*)|(?<op>[+\-*/%(),]))\s*");

        private static void CheckExpression(string expression)
        {
            int pos = 0;
            // Any other text, including a bare identifier such as a dimension name, stops the walk
            // with an exception; "2 * Math.PI" passes as 2, *, Math.PI, while "2 * Math.Foo" fails
            // the member check.
            while (pos < expression.Length)
            {
                Match m = formulaToken.Match(expression, pos);
                if (!m.Success || m.Length == 0)
                    throw new Exception("Invalid formula near: " + expression.Substring(pos));
                Group member = m.Groups["member"];
                if (member.Success && typeof(Math).GetMember(member.Value, BindingFlags.Public | BindingFlags.Static).Length == 0)
                    throw new Exception("Invalid formula member: " + member.Value);
                pos += m.Length;
            }
        }

        public static double Calculate(string expression)
        {
            // A null expression is checked as empty text and concatenated as empty, so compilation
            // fails and that error is thrown.
            CheckExpression(expression ?? string.Empty);

            var compilerParams = new CompilerParameters
            {
                GenerateInMemory = true,
                GenerateExecutable = false
            };
            compilerParams.ReferencedAssemblies.Add("System.dll");

            // C# rules apply to the body: "1/2" divides integers and returns 0, while "1.0/2"
            // returns 0.5.
            string code = @"using System; 
class CalcClass {
    public double eval()
    {
        return " + expression + @";
    }
}";

            // http://msdn.microsoft.com/en-us/library/c6cfw35a.aspx to see available codeProvider Options
            var provider = new Microsoft.CSharp.CSharpCodeProvider();
            var compilerResults =
                provider.CompileAssemblyFromSource(compilerParams, code);
            provider.Dispose();
            foreach (var err in compilerResults.Errors)
                throw new Exception(((CompilerError)err).ErrorText);
            if (compilerResults.Errors.Count == 0 && compilerResults.CompiledAssembly != null) {
                var result = 0d;
                try {
                    var myAssembly = compilerResults.CompiledAssembly;
                    var assemblies = myAssembly.GetTypes();
                    var calcType = myAssembly.GetType("CalcClass");
                    if (calcType != null)
                    {
                        var method = calcType.GetMethod("eval");
                        var calcInstance = Activator.CreateInstance(calcType);
                        result = (double)method.Invoke(calcInstance, new object[] { });
                    }
                } catch (Exception e) {
                    throw e;
                }
                return result;
            }
            throw new Exception("Can't compile formula.");
        }
    }

    class MathParser
    {
        double result;
        string[] args;
        List<ImpDimension> dimensions;

        const string splitPattern = @"([\+\-\*\/])"; // http://regextester.com/23

        private delegate double BinaryOperation(double a, double b);

        public MathParser(string input, List<ImpDimension> dimensions)
        {
            // The capturing group keeps operators in the array: "W + 2*H" becomes ["W ", "+", "
            // 2", "*", "H"], operands at even indexes. A leading minus, as in "-3", leaves an
            // empty first operand, which fails to parse.
            args = Regex.Split(input, splitPattern);
            if (args.Length == 0)
                throw new Exception("parameter does not seem valid");
            this.dimensions = dimensions;
            this.result = double.NaN;
        }

        public double Result
        {
            get { return this.result; }
        }
        private double GetValue(string arg)
        {
            try
            {
                arg = arg.Trim();
                foreach (ImpDimension imp in dimensions)
                {
                    // Names match ignoring case and take priority over numbers; other text is
                    // parsed with the invariant culture, so "2.5" is always 2.5.
                    if (imp.Name.Equals(arg, StringComparison.OrdinalIgnoreCase))
                    {
                        return imp.Value;
                    }
                }
                return Convert.ToDouble(arg, CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                throw new Exception("Formula argument can't be evaluated to double: " + ex.Message);
            }
        }
        public bool Check()
        {
            int remainder;
            Math.DivRem(args.Length, 2, out remainder);
            if (remainder != 1)
                throw new Exception("It needs an odd argument count for formulas.");

            // Every operand is resolved so a bad one throws now, but operators are not applied;
            // result holds only the first operand.
            result = GetValue(args[0]);
            for (int i = 1; i + 1 < args.Length; i = i + 2)
            {
                GetValue(args[i + 1]);
            }
            return true;
        }
        public bool Evaluate()
        {
            // No precedence: with W=3 and H=4, "W + 2*H" gives (3+2)*4 = 20.
            result = GetValue(args[0]);
            for (int i = 1; i + 1 < args.Length; i = i + 2)
            {
                double data = GetValue(args[i + 1]);
                result = GetDelegate(args[i]).Invoke(result, data);
            }
            return true;
        }

        private BinaryOperation GetDelegate(string op)
        {
            switch (op)
            {
                case "+":
                    return Add;
                case "-":
                    return Subtract;
                case "*":
                    return Multiply;
                case "/":
                    return Divide;
                default:
                    throw new Exception("Invalid operator");
            }
        }
        private double Add(double a, double b) { return a + b; }
        private double Subtract(double a, double b) { return a - b; }
        private double Multiply(double a, double b) { return a * b; }
        private double Divide(double a, double b)
        {
            // A zero divisor throws instead of giving infinity or NaN.
            if (b != 0)
                return a / b;
            else
                throw new DivideByZeroException();
        }
    }
}
