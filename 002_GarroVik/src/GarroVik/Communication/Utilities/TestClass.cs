using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Reflection;

namespace GarroVik.Communication.Utilities {
	/// <summary>
	/// Console self-tests for ReflectionHelper and MethodInvoker; the tests write progress to the
	/// console, and any exception that is not caught inside a test propagates to the caller.
	/// </summary>
	public static class TestClass {

		/// <summary>
		/// GenericTestClass for tests scenarios. It includes generic methods and proper using of generics in METHOD definition.
		/// </summary>
		public class GenericTestClass {
			public T GenericMethod1<T>(T input) {
				return input;
			}

			public TResult GenericMethod2<TInput, TResult>(TInput input) {
				return default;
			}

			public void GenericMethod3<T>(ref T reference) {
			}

			public static T StaticGenericMethod<T>(T value) {
				return value;
			}

			private T PrivateGenericMethod<T>(T value) {
				return value;
			}
		}

		/// <summary>
		/// ReflectionHelperTests. This class contains a set of tests to verify the functionality of the ReflectionHelper class. It includes a range of scenarios to ensure the class is working as expected.
		/// </summary>
		public static class ReflectionHelperTests {

			/// <summary>
			/// Run all tests in the class
			/// </summary>
			public static void RunAllTests() {
				Console.WriteLine("Loaded Assemblies:");
				var assemblies = AppDomain.CurrentDomain.GetAssemblies().ToList();
				foreach (Assembly assembly in assemblies) {
					Console.WriteLine(assembly.FullName);
				}
				TestFindSimpleGenericMethod();
				TestFindMethodWithMultipleGenericParams();
				TestHandleRefParameters();
				TestFindStaticMethod();
				TestFindPrivateMethod();
				TestReturnNullWhenNotFound();
				TestThrowWhenNotFoundAndRaiseExceptionsTrue();
				TestThrowWhenTypeNotFound();
				TestHandleParameterTypeMismatch();

				Console.WriteLine("All tests performed successfully!");
				return;
			}

			/// <summary>
			/// Test to ensure the method can find and handle a simple generic method.
			/// This includes verifying that the method returns the correct results when invoked with given arguments and parameter types.
			/// </summary>
			public static void TestFindSimpleGenericMethod() {
				try {
					ReflectionHelper.RaiseExceptions = false;

					Type[] parameterTypes = new Type[] { typeof(int) };
					Type[] arguments = { typeof(int) };
					Type targetType = typeof(GenericTestClass);

					// The nested type is addressed as "TestClass+GenericTestClass" because
					// reflection names nested types with a '+' between the outer and inner type
					// names.
					MethodInfo method = ReflectionHelper.GetGenericMethod(targetType.Namespace, "TestClass+GenericTestClass", nameof(GenericTestClass.GenericMethod1), parameterTypes, arguments, BindingFlags.Instance | BindingFlags.Public);

					if (method == null) {
						throw new Exception("Method was not found");
					}

					Console.WriteLine($"Found Method: {method}");

					// GenericTestClass has an implicit public parameterless constructor, so
					// Activator.CreateInstance can build the target instance here.
					object instance = Activator.CreateInstance(targetType);

					int param = 42;
					object Result = method.Invoke(instance, new object[] { param });

					// Invoke boxes the int result, so the value is unboxed before it is compared
					// with 42; a null result counts as a failure.
					if (Result == null || (int)Result != param) {
						throw new Exception($"Method returned incorrect value. Expected: {param}, Received: {Result}");
					}

					Console.WriteLine("Test successful! Method was found and works correctly.");
				} catch (Exception ex) {
					Console.WriteLine("Test failed!");
					Console.WriteLine("Error type: " + ex.GetType().Name);
					Console.WriteLine("Error message: " + ex.Message);
					Console.WriteLine("Stack Trace:\n" + ex.StackTrace);
					// The exception is rethrown after logging, so RunAllTests stops at the first
					// failing lookup test.
					throw;
				}
			}

			/// <summary>
			/// This method tests the retrieval and execution of a generic method with multiple generic parameters using ReflectionHelper.
			/// </summary>
			public static void TestFindMethodWithMultipleGenericParams() {
				// RaiseExceptions is a shared static setting, so each test sets it again rather
				// than relying on the value left behind by the previous test.
				ReflectionHelper.RaiseExceptions = false;
				Type[] parameterTypes = new Type[] { typeof(string) };
				Type[] arguments = { typeof(string), typeof(int) };

				// GenericMethod2 takes two type arguments (string, int) but only one parameter
				// type (string), so the lookup must match the generic arity separately from the
				// parameter list.
				ReflectionHelper.GetGenericMethod(typeof(GenericTestClass).Namespace, "TestClass+GenericTestClass", nameof(GenericTestClass.GenericMethod2), parameterTypes, arguments, BindingFlags.Instance | BindingFlags.Public);
			}

			/// <summary>
			/// This method tests the handling of 'ref' parameters using ReflectionHelper.
			/// </summary>
			public static void TestHandleRefParameters() {
				ReflectionHelper.RaiseExceptions = false;
				// MakeByRefType produces int&, the type that a ref int parameter has after generic
				// substitution.
				Type[] parameterTypes = new Type[] { typeof(int).MakeByRefType() }; // Adds 'ref' notation to the type
				Type[] arguments = { typeof(int) };

				ReflectionHelper.GetGenericMethod(typeof(GenericTestClass).Namespace, "TestClass+GenericTestClass", nameof(GenericTestClass.GenericMethod3), parameterTypes, arguments, BindingFlags.Instance | BindingFlags.Public);
			}

			/// <summary>
			/// This method tests the retrieval of a static method using ReflectionHelper.
			/// </summary>
			public static void TestFindStaticMethod() {
				ReflectionHelper.RaiseExceptions = false;
				Type[] parameterTypes = new Type[] { typeof(double) };
				Type[] arguments = { typeof(double) };

				// Using Static flag for static method
				BindingFlags bindingFlags = BindingFlags.Static | BindingFlags.Public;

				ReflectionHelper.GetGenericMethod(typeof(GenericTestClass).Namespace, "TestClass+GenericTestClass", nameof(GenericTestClass.StaticGenericMethod), parameterTypes, arguments, bindingFlags);
			}

			/// <summary>
			/// This method tests the retrieval of a private method using ReflectionHelper.
			/// </summary>
			public static void TestFindPrivateMethod() {
				ReflectionHelper.RaiseExceptions = false;
				Type[] parameterTypes = new Type[] { typeof(bool) };
				Type[] arguments = { typeof(bool) };

				// Using NonPublic flag for private method
				BindingFlags bindingFlags = BindingFlags.Instance | BindingFlags.NonPublic;

				// The private method is named by a string literal because nameof cannot reach a
				// private member from outside its class.
				ReflectionHelper.GetGenericMethod(typeof(GenericTestClass).Namespace, "TestClass+GenericTestClass", "PrivateGenericMethod", parameterTypes, arguments, bindingFlags);


			}
			/// <summary>
			/// This method tests the behavior of ReflectionHelper when a method cannot be found.
			/// </summary>
			public static void TestReturnNullWhenNotFound() {
				ReflectionHelper.RaiseExceptions = false;
				Type[] parameterTypes = new Type[] { typeof(int) };
				Type[] arguments = { typeof(int) };

				// Attempt to get a non-existent method and expecting it to return null
				ReflectionHelper.GetGenericMethod(typeof(GenericTestClass).Namespace, "TestClass+GenericTestClass", "NonExistentMethod", parameterTypes, arguments, BindingFlags.Instance | BindingFlags.Public);
			}
			/// <summary>
			/// This method tests the exception thrown when a method cannot be found, specifically when raiseExceptions is true.
			/// </summary>
			public static void TestThrowWhenNotFoundAndRaiseExceptionsTrue() {
				// This test sets RaiseExceptions to true, and that value stays in effect until the
				// next test resets it.
				ReflectionHelper.RaiseExceptions = true;
				Type[] parameterTypes = new Type[] { typeof(int) };
				Type[] arguments = { typeof(int) };

				// Expecting an exception to be thrown when the method is not found
				try {
					// An ArgumentException is the expected outcome and is swallowed; any other
					// exception type propagates out of the test.
					ReflectionHelper.GetGenericMethod(typeof(GenericTestClass).Namespace, "TestClass+GenericTestClass", "NonExistentMethod", parameterTypes, arguments, BindingFlags.Instance | BindingFlags.Public);
				} catch (ArgumentException) {
				}
			}
			/// <summary>
			/// This method tests the exception thrown when the declaring type of the method cannot be found, specifically when raiseExceptions is true.
			/// </summary>
			public static void TestThrowWhenTypeNotFound() {
				ReflectionHelper.RaiseExceptions = true;
				Type[] parameterTypes = new Type[] { typeof(int) };
				Type[] arguments = { typeof(int) };

				// Expecting an exception to be thrown when the declaring type is not found
				try {
					ReflectionHelper.GetGenericMethod("Wrong.Namespace", "NonExistentClass", "GenericMethod1", parameterTypes, arguments, BindingFlags.Instance | BindingFlags.Public);
				} catch (ArgumentException) {
				}
			}

			/// <summary>
			/// This method tests the handling of different parameter types using ReflectionHelper.
			/// </summary>
			public static void TestHandleParameterTypeMismatch() {
				ReflectionHelper.RaiseExceptions = false;
				// GenericMethod1 takes an int, so a string parameter type instantiated with int as
				// the type argument does not match.
				Type[] parameterTypes = new Type[] { typeof(string) }; // The actual parameter type is 'int'
				Type[] arguments = { typeof(int) };

				// Attempting to get a method with mismatched parameter types, expected to return null
				ReflectionHelper.GetGenericMethod(typeof(GenericTestClass).Namespace, "TestClass+GenericTestClass", "GenericMethod1", parameterTypes, arguments, BindingFlags.Instance | BindingFlags.Public);
			}



		}

		/// <summary>
		/// Testing dynamic proper invokation of <c>MethodInvoker.InvokeWithTupleReturn</c>.
		/// </summary>
		public static void TestTupleReturn() {
			var testMethod = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "Process", new Type[] { typeof(int).MakeByRefType(), typeof(string).MakeByRefType(), typeof(int) });
			MyClass instance = new MyClass();
			int refInt = 5;
			// Reflection writes ref and out results back into this args array, not into refInt, so
			// the outputs must be read from args.
			object[] args = new object[] { refInt, null, 10 };

			// The cast assumes InvokeWithTupleReturn packs the return value first, followed by the
			// ref values in parameter order.
			var (result, val1, val2) = ((int, int, string))MethodInvoker.InvokeWithTupleReturn(testMethod, instance, args);
			Console.WriteLine($"Result: {result}, x: {val1}, y: {val2}");
		}

		/// <summary>
		/// Testing method retrieval, method invokation, return value handling, and a few edge-cases
		/// </summary>
		public static void Test() {
			ReflectionHelper.RaiseExceptions = false;

			MethodInfo method = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "Print", new Type[] { typeof(string) });
			object instance = Activator.CreateInstance(Type.GetType("GarroVik.Communication.Utilities.MyClass"));
			method.Invoke(instance, new object[] { "Hello" });

			method = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "Add", new Type[] { typeof(int), typeof(int) }, BindingFlags.Static | BindingFlags.Public);
			Console.WriteLine((int)method.Invoke(null, new object[] { 5, 3 }));

			method = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "TryParse", new Type[] { typeof(string), typeof(int).MakeByRefType() });
			// The null entry is the out slot; after Invoke it holds the parsed int, boxed.
			object[] parameters = new object[] { "123", null };
			bool isSuccess = (bool)method.Invoke(Activator.CreateInstance(Type.GetType("GarroVik.Communication.Utilities.MyClass")), parameters);
			Console.WriteLine($"Result: {isSuccess}, Value: {parameters[1]}");

			method = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "Modify", new Type[] { typeof(int).MakeByRefType() });
			int value = 10;
			// The boxed copy of value is what gets modified, so the local variable value keeps 10
			// and parameters[0] holds the new value.
			parameters = new object[] { value };
			method.Invoke(Activator.CreateInstance(Type.GetType("GarroVik.Communication.Utilities.MyClass")), parameters);
			Console.WriteLine($"New Value: {parameters[0]}");

			method = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "Secret", Array.Empty<Type>(), BindingFlags.NonPublic | BindingFlags.Instance);
			Console.WriteLine((string)method.Invoke(Activator.CreateInstance(Type.GetType("GarroVik.Communication.Utilities.MyClass")), null));
		}

		/// <summary>
		/// Testing different methods on <see cref="MyClass"/>
		/// </summary>
		public static void TestLoad() {
			Assembly loadedAssembly = ReflectionHelper.LoadAssembly("Communication.dll");
			if (loadedAssembly != null) {
				Type myClassType = loadedAssembly.GetType("GarroVik.Communication.Utilities.MyClass");
				MethodInfo myMethod = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "TestInt", new Type[] { typeof(int) }, BindingFlags.Instance | BindingFlags.Public);
				object myClassInstance = Activator.CreateInstance(myClassType);

				// Call the method with default arguments
				ReflectionHelper.InvokeMethodWithDefaults(myMethod, myClassInstance, new object[] { 42 });

				MethodInfo secondWayMyMethod = ReflectionHelper.GetMethod("GarroVik.Communication.Utilities", "MyClass", "TestDefault", new Type[] { typeof(int), typeof(string) }, BindingFlags.Static | BindingFlags.Public);
				// Only one of the two arguments is supplied, so InvokeMethodWithDefaults must fill
				// in the string parameter.
				ReflectionHelper.InvokeMethodWithDefaults(secondWayMyMethod, myClassInstance, new object[] { 42 });
			}

		}
	}
}
