using LOGIClinkAPINet;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Text;

namespace GarroVik.Communication.Utilities
{
    // **ReflectionHelper Class - Contains Methods for Reflection Invoking and Calling**
    public static class ReflectionHelper
    {
        /// <summary>
        /// Indicates if error shall be raised or returned as null
        /// </summary>
        public static bool RaiseExceptions { get; set; }

        /// <summary>
        /// Loads an assembly from the given path
        /// </summary>
        /// <param name="assemblyPath"></param>
        /// <returns></returns>
        /// <exception cref="Exception"></exception>
        public static Assembly LoadAssembly(string assemblyPath)
        {
            // Returns null instead of throwing unless RaiseExceptions is set. Callers must check
            // for null.
            try
            {
                // Load the assembly
                Assembly assembly = Assembly.LoadFrom(assemblyPath);
                return assembly;
            }
            catch (Exception ex)
            {
                Console.WriteLine("Exception while tring to load the assembly: " + ex.Message);
                // A bare throw keeps the original stack trace.
                if (RaiseExceptions) throw;
            }
            return null;
        }


        /// <summary>
        /// Calls the method by preset the parameters with default values if not provided
        /// </summary>
        /// <param name="method"></param>
        /// <param name="instance"></param>
        /// <param name="providedParameters"></param>
        /// <returns></returns>
        /// <exception cref="ArgumentNullException"></exception>
        public static object InvokeMethodWithDefaults(MethodInfo method, object instance = null, object[] providedParameters = null)
        {
            try
            {
                // A null method is caught below like any other failure, so it returns null unless
                // RaiseExceptions is set.
                if (method == null) throw new ArgumentNullException("method");

                ParameterInfo[] parameters = method.GetParameters();
                // Slots with no provided value and no declared default stay null for reference
                // types.
                object[] defaultParameters = new object[parameters.Length];

                // Assign either the provided value or the method's default value
                for (int i = 0; i < parameters.Length; i++)
                {
                    // Provided values fill parameters by position. Extra provided values beyond
                    // the parameter count are ignored.
                    if (providedParameters != null && i < providedParameters.Length)
                        defaultParameters[i] = providedParameters[i];
                    else if (parameters[i].HasDefaultValue)
                        defaultParameters[i] = parameters[i].DefaultValue;
                    else if (parameters[i].ParameterType.IsValueType)
                        defaultParameters[i] = Activator.CreateInstance(parameters[i].ParameterType); // Default value for value types
                }

                // Invoke the method
                return method.Invoke(instance, defaultParameters);
            }
            catch(Exception ex)
            {
                // Exceptions thrown inside the called method come here wrapped in
                // TargetInvocationException, so the message printed is the wrapper's, not the
                // inner one.
                Console.WriteLine("Exception while trying to call the method: " + ex.Message);
                if (RaiseExceptions) throw;
            }
            // Null is also what a void or null-returning method yields, so a null result does not
            // by itself show a failure.
            return null;
        }

        /// <summary>
        /// Returns the parameterless method as MethodInfo from stated class name to get/invoke the method maybe later.
        /// </summary>
        /// <param name="namespaceName">Stated Namespace</param>
        /// <param name="className">Stated Classname</param>
        /// <param name="methodName">Stated Method Name</param>
        /// <returns>Returns the MethodInfo if found, otherwise null or throws an exception</returns>
        /// <exception cref="ArgumentException"></exception>
        public static MethodInfo GetUniqueMethod(string namespaceName, string className, string methodName)
        {
            // Flags setzen für Instanz und öffentliche Methoden
            BindingFlags bindingFlags = BindingFlags.Public | BindingFlags.Instance;

            // Keine Parameter
            Type[] parameterTypes = new Type[] { };

            // Gibt die spezifische Methode zurück, die den angegebenen Parametern entspricht
            return GetMethod(namespaceName, className, methodName, parameterTypes, bindingFlags);
        }

        /// <summary>
        /// Returns the method as MethodInfo from stated class name to get/invoke the method maybe later.
        /// </summary>
        /// <param name="namespaceName">Stated Namespace</param>
        /// <param name="className">Stated Classname</param>
        /// <param name="methodName">Stated Method Name</param>
        /// <param name="parameterTypes">Stated Parameter Types</param>
        /// <returns>Returns the MethodInfo if found, otherwise null or throws an exception</returns>
        /// <exception cref="ArgumentException"></exception>
        public static MethodInfo GetMethod(string namespaceName, string className, string methodName, Type[] parameterTypes)
        {
            // Flags setzen für Instanz und öffentliche Methoden
            BindingFlags bindingFlags = BindingFlags.Public | BindingFlags.Instance;

            // Gibt die spezifische Methode zurück, die den angegebenen Parametern entspricht
            return GetMethod(namespaceName, className, methodName, parameterTypes, bindingFlags);
        }

        /// <summary>
        /// Returns the method as MethodInfo from stated class name to get/invoke the method maybe later.
        /// </summary>
        /// <param name="namespaceName">Stated Namespace</param>
        /// <param name="className">Stated Classname</param>
        /// <param name="methodName">Stated Method Name</param>
        /// <param name="parameterTypes">Stated Parameter Types</param>
        /// <param name="bindingFlags">Stated Binding Attributes</param>
        /// <returns>Returns the MethodInfo if found, otherwise null or throws an exception</returns>
        /// <exception cref="ArgumentException"></exception>
        public static MethodInfo GetMethod(string namespaceName, string className, string methodName, Type[] parameterTypes, BindingFlags bindingFlags)
        {
            try
            {
                // Type des Objekts abrufen
                string typeName = namespaceName + "." + className;
                // Type.GetType without an assembly-qualified name only searches the calling
                // assembly and mscorlib. Types from other assemblies are not found here.
                Type type = (Type.GetType(typeName) ?? throw new ArgumentException($"Typ '{typeName}' nicht gefunden."));

                // Methode finden, die den angegebenen Namen und Parameter matcht
                MethodInfo[] foundMethods = type.GetMethods(bindingFlags).Where(m => m.Name == methodName).ToArray();
                // An overload that exists but is not public instance (or does not match the given
                // flags) counts as not found.
                if (foundMethods.Length == 0) throw new ArgumentException($"Methode '{methodName}' nicht gefunden.");

                // Gibt die spezifische Methode zurück, die den angegebenen Parametern entspricht, ansonsten wird eine Ausnahme geworfen
                return foundMethods.FirstOrDefault(m =>
                {
                    var mParams = m.GetParameters();
                    // Parameters are matched by count and exact type. Base or derived types do not
                    // match.
                    if (mParams.Length != parameterTypes.Length) return false;

                    for (int i = 0; i < mParams.Length; i++)
                    {
                        Type paramType = mParams[i].ParameterType;
                        Type expectedType = parameterTypes[i];

                        // Check for ref or out
                        if (paramType.IsByRef)
                        {
                            // A ref or out parameter needs a by-ref expected type, such as
                            // typeof(int).MakeByRefType(). The by-ref form does not tell ref from
                            // out, so both match the same request.
                            if (!expectedType.IsByRef) return false;
                            
                            // Compare the underlying type
                            if (paramType.GetElementType() != expectedType.GetElementType()) return false;
                        }
                        else
                        {
                            // A by-ref expected type never equals a plain parameter type, so it
                            // cannot match a by-value parameter.
                            if (paramType != expectedType) return false;
                        }
                    }
                    // FirstOrDefault returns the first match in GetMethods order if more than one
                    // overload fits.
                    return true;
                }) ?? throw new ArgumentException($"Methode '{methodName}' mit den angegebenen Parametertypen nicht gefunden.");
            }
            catch (ArgumentException argEx)
            {
                Console.WriteLine($"ArgumentException occured: {argEx.Message}");
                // throw with the variable resets the stack trace to this line.
                if (RaiseExceptions) throw argEx;
            }
            catch (TargetInvocationException invokeEx)
            {
                Console.WriteLine($"TargetInvocationException occured: {invokeEx.InnerException?.Message}");
                if (RaiseExceptions) throw invokeEx;
            }
            catch (Exception ex)
            {
                Console.WriteLine($"Exception occured: {ex.Message}");
                if (RaiseExceptions) throw ex;
            }
            // Every failure ends here with null when RaiseExceptions is false.
            return null;
        }

        /// <summary>
        /// Returns the method as MethodInfo from stated class name to get/invoke the method maybe later.
        /// </summary>
        /// <param name="namespaceName">Stated Namespace</param>
        /// <param name="className">Stated Classname</param>
        /// <param name="methodName">Stated Method Name</param>
        /// <param name="parameterTypes">Stated Parameter Types</param>
        /// <param name="genericTypeArgs">Stated Generic Type Arguments</param>
        /// <param name="bindingFlags">Stated Instance | Public</param>
        /// <returns>Returns the MethodInfo if found, otherwise null or throws an exception</returns>
        /// <exception cref="ArgumentException"></exception>
        public static MethodInfo GetGenericMethod(string namespaceName, string className, string methodName, Type[] parameterTypes, Type[] genericTypeArgs, BindingFlags bindingFlags = BindingFlags.Instance | BindingFlags.Public)
        {
            try
            {
                // Retrieve the type with a fallback result search within all (current domain) loaded assemblies
                string fullTypeName = namespaceName + "." + className;
                // Unlike GetMethod, this falls back to every assembly already loaded in the
                // current AppDomain, taking the first that defines the name.
                Type type = Type.GetType(fullTypeName) ?? AppDomain.CurrentDomain.GetAssemblies()
                                .Select(a => a.GetType(fullTypeName))
                                .FirstOrDefault(t => t != null);
                if (type == null)
                {
                    throw new ArgumentException($"Typ '{fullTypeName}' not found.");
                }

                // Retrieve all generic method definitions with the given name
                var methods = type.GetMethods(bindingFlags)
                                  .Where(m => m.Name == methodName && m.IsGenericMethodDefinition)
                                  .ToList();

                // This path returns null without logging when RaiseExceptions is false.
                if (methods.Count == 0)
                {
                    if(RaiseExceptions) throw new ArgumentException($"Generic method '{methodName}' not found.");
                    return null;
                }

                // Find suitable generic method with exception handling
                foreach (var method in methods)
                {
                    try
                    {
                        // MakeGenericMethod throws ArgumentException when the argument count or
                        // constraints do not fit. That exception is caught below so the next
                        // candidate is tried.
                        var genericMethod = method.MakeGenericMethod(genericTypeArgs);

                        // Check Paraeter types
                        var parameters = genericMethod.GetParameters();
                        if (parameters.Length != parameterTypes.Length) continue;

                        bool isMatch = true;
                        for (int i = 0; i < parameters.Length && isMatch; i++)
                        {
                            // Compares against the closed parameter types. For Foo<T>(T x) with
                            // genericTypeArgs {int}, parameterTypes must be {typeof(int)}.
                            if (parameters[i].ParameterType != parameterTypes[i])
                            {
                                isMatch = false;
                            }
                        }

                        if (isMatch) return genericMethod;
                    }
                    catch (ArgumentException)
                    {
                        // Only ArgumentException is skipped. Other exceptions end the search and
                        // are handled by the outer catch.
                        continue; // Wenn die Typargumente nicht passen, versuche die nächste Methode.
                    }
                }

                // This ArgumentException is caught by the catch just below. With RaiseExceptions
                // off, it is logged and null is returned.
                throw new ArgumentException($"No suitable method '{methodName}' found with the given type arguments.");
            }
            catch (ArgumentException argEx)
            {
                Console.WriteLine("ArgumentException: " + argEx.Message);
                if (RaiseExceptions) throw;
            }
            catch (Exception ex)
            {
                Console.WriteLine("Exception: " + ex.Message);
                if (RaiseExceptions) throw;
            }
            return null;
        }
    }


    /// <summary>
    /// Invokes methods via compiled expressions and returns the result together with ref/out values as a tuple
    /// </summary>
    public static class MethodInvoker
    {
        /// <summary>
        /// One compiled delegate per MethodInfo, shared across threads. Entries are never removed.
        /// </summary>
        private static readonly ConcurrentDictionary<MethodInfo, Func<object, object[], object>> _cache
            = new ConcurrentDictionary<MethodInfo, Func<object, object[], object>>();

        public static object InvokeWithTupleReturn(MethodInfo method, object target, params object[] args)
        {
            // GetOrAdd may compile the same method twice under a race, but only one delegate is
            // kept.
            var invoker = _cache.GetOrAdd(method, CompileMethod);
            // By-ref values are written back into args by the delegate, so args must hold one slot
            // per parameter, including out parameters.
            var result = invoker(target, args);
            return PackageResult(method, args, result);
        }

        private static Func<object, object[], object> CompileMethod(MethodInfo method)
        {
            // The delegate takes the target and the argument array as object, so every value is
            // cast to its declared type inside the delegate. A wrong runtime type throws
            // InvalidCastException at call time.
            var targetExp = Expression.Parameter(typeof(object), "target");
            var argsExp = Expression.Parameter(typeof(object[]), "args");

            var parameters = method.GetParameters();
            var parameterExpressions = new Expression[parameters.Length];
            var blockParameters = new List<ParameterExpression>();
            var bodyExpressions = new List<Expression>();

            // Instanzvariable für nicht-statische Methoden
            Expression instanceExp = method.IsStatic ? null : Expression.Convert(targetExp, method.DeclaringType);

            // Parameterverarbeitung
            for (int i = 0; i < parameters.Length; i++)
            {
                var param = parameters[i];
                // ArrayIndex throws IndexOutOfRangeException when args is shorter than the
                // parameter list.
                var argExp = Expression.ArrayIndex(argsExp, Expression.Constant(i));

                if (param.ParameterType.IsByRef)
                {
                    var valueType = param.ParameterType.GetElementType();
                    // ref and out arguments are staged in a block-local variable, because an array
                    // element boxed as object cannot be passed by reference directly.
                    var variable = Expression.Variable(valueType, "ref_" + param.Name);
                    blockParameters.Add(variable);

                    // Only ref parameters are seeded from args. Out parameters start at the
                    // variable's default and ignore the incoming value.
                    if (!param.IsOut)
                    {
                        bodyExpressions.Add(Expression.Assign(
                            variable,
                            Expression.Convert(argExp, valueType)
                        ));
                    }
                    parameterExpressions[i] = variable;
                }
                else
                {
                    parameterExpressions[i] = Expression.Convert(argExp, param.ParameterType);
                }
            }

            // Methodenaufruf
            Expression callExp = method.ReturnType == typeof(void)
                ? Expression.Call(instanceExp, method, parameterExpressions)
                : Expression.Convert(
                    Expression.Call(instanceExp, method, parameterExpressions),
                    typeof(object)
                );

            // The result variable is declared even for void methods, where it stays null.
            var resultVar = Expression.Variable(typeof(object), "result");
            blockParameters.Add(resultVar);
            bodyExpressions.Add(method.ReturnType == typeof(void)
                ? callExp
                : Expression.Assign(resultVar, callExp));

            // Ergebnisse in Array zurückschreiben
            for (int i = 0; i < parameters.Length; i++)
            {
                // Write-back runs after the call, so args then holds the values the method
                // assigned to its ref and out parameters.
                if (parameters[i].ParameterType.IsByRef)
                {
                    bodyExpressions.Add(Expression.Assign(
                        Expression.ArrayAccess(argsExp, Expression.Constant(i)),
                        Expression.Convert(parameterExpressions[i], typeof(object))
                    ));
                }
            }

            // The last expression of the block is its value, which is null for void methods.
            bodyExpressions.Add(method.ReturnType == typeof(void)
                ? Expression.Constant(null, typeof(object))
                : resultVar);

            var body = Expression.Block(blockParameters, bodyExpressions);
            return Expression.Lambda<Func<object, object[], object>>(body, targetExp, argsExp).Compile();
        }

        private static object PackageResult(MethodInfo method, object[] args, object returnValue)
        {
            // IsOut alone also covers by-ref, so this selects every ref and out parameter in
            // declaration order.
            var outParams = method.GetParameters()
                                .Select((p, i) => new { Param = p, Index = i })
                                .Where(x => x.Param.IsOut || x.Param.ParameterType.IsByRef)
                                .ToArray();

            if (outParams.Length == 0)
            {
                // With no by-ref parameters, the raw return value is given back as is. Only a null
                // or void result becomes an empty ValueTuple, whose single element is the default
                // of the return type (or object for void).
                return returnValue ?? Activator.CreateInstance(
                    typeof(ValueTuple<>).MakeGenericType(method.ReturnType == typeof(void) ? typeof(object) : method.ReturnType));
            }

            var tupleElements = new object[outParams.Length + 1];
            // Element 0 is always the return value, followed by the ref and out values in
            // parameter order. For example, TestMethod(ref 3, out y, 4) gives (10, 6, "Output 4").
            tupleElements[0] = returnValue;

            for (int i = 0; i < outParams.Length; i++)
            {
                tupleElements[i + 1] = args[outParams[i].Index];
            }

            var typeArgs = new Type[tupleElements.Length];
            // void is replaced by object, because void cannot be a tuple type argument.
            typeArgs[0] = method.ReturnType == typeof(void) ? typeof(object)
                : method.ReturnType;

            for (int i = 0; i < outParams.Length; i++)
            {
                typeArgs[i + 1] = outParams[i].Param.ParameterType.IsByRef
                    ? outParams[i].Param.ParameterType.GetElementType()
                    : outParams[i].Param.ParameterType;
            }

            // The created tuple is boxed, so callers get it back as object.
            return Activator.CreateInstance(GetTupleType(typeArgs), tupleElements);
        }

        private static Type GetTupleType(Type[] typeArgs)
        {
            switch (typeArgs.Length)
            {
                case 1: return typeof(ValueTuple<>).MakeGenericType(typeArgs);
                case 2: return typeof(ValueTuple<,>).MakeGenericType(typeArgs);
                case 3: return typeof(ValueTuple<,,>).MakeGenericType(typeArgs);
                case 4: return typeof(ValueTuple<,,,>).MakeGenericType(typeArgs);
                case 5: return typeof(ValueTuple<,,,,>).MakeGenericType(typeArgs);
                case 6: return typeof(ValueTuple<,,,,,>).MakeGenericType(typeArgs);
                case 7: return typeof(ValueTuple<,,,,,,>).MakeGenericType(typeArgs);
                case 8: return typeof(ValueTuple<,,,,,,,>).MakeGenericType(typeArgs);
                // ValueTuple takes at most eight type arguments, and the eighth is meant to be a
                // nested tuple. So eight elements (return value plus seven by-ref values) are at
                // the edge of what works, and nine or more throw here.
                default: throw new NotSupportedException("Tuples with more than 8 elements are not supported");
            }
        }
    }

    /// <summary>
    /// Description for all Test Methods
    /// </summary>
    public class MyClass
    {
        // Normale Methode
        public void Print(string text)
        {
            Console.WriteLine("Print: " + text);
        }

        // Static Methode
        public static int Add(int a, int b)
        {
            return a + b;
        }

        // Methode mit out-Parameter (bool)
        public bool TryParse(string input, out int result)
        {
            // The out parameter is always assigned, with 0 when parsing fails.
            return Int32.TryParse(input, out result);
        }

        // Methode mit ref-Parameter
        public void Modify(ref int value)
        {
            value *= 2;
        }

        // Privat Methode
        private string Secret()
        {
            return "Geheim!";
        }

        // Gemischte Parameter (ref/out/normal)
        public int TestMethod(ref int x, out string y, int z)
        {
            x *= 2;
            y = "Output " + z.ToString();
            // x is already doubled here, so x = 3 and z = 4 return 10.
            return x + z;
        }

        // Überladene Methoden
        public void Process(ref int x) { }
        /// <summary>
        /// Overloads that differ only in their by-ref parameters are told apart only by passing
        /// by-ref types to GetMethod.
        /// </summary>
        public int Process(ref int x, out string y) { y = ""; return 0; }
        // Überladene Methode mit 3 Parametern
        public int Process(ref int x, out string y, int z)
        {
            y = "Processed";
            x += 1;
            return x + z;
        }

        public int TestInt(int i)
        {
            return i * 2;
        }

        // Mit Default Wert
        public static void TestDefault(int i, string s = "NoValue")
        {
        }
    }
}
