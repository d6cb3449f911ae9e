using System;
using System.Reflection;
using System.Reflection.Emit;

namespace Bribelio.License.Tests
{
    /// <summary>
    /// Mono has no WPF, and WriteLicenseFileCommand ends by showing a WPF message box, so its
    /// method cannot be compiled here. For the tests only, a missing PresentationFramework is
    /// answered with an assembly built in memory that holds just that call: MessageBox.Show(text,
    /// caption, button) returning OK without showing anything.
    /// </summary>
    internal static class WpfMessageBoxStandIn
    {
        private static Assembly s_assembly;

        public static void Install()
        {
            if (Type.GetType("System.Windows.MessageBox, PresentationFramework", false) != null)
            {
                return; // real WPF
            }
            AppDomain.CurrentDomain.AssemblyResolve -= Resolve;
            AppDomain.CurrentDomain.AssemblyResolve += Resolve;
        }

        private static Assembly Resolve(object sender, ResolveEventArgs args)
        {
            if (!args.Name.StartsWith("PresentationFramework,", StringComparison.Ordinal))
            {
                return null;
            }
            if (s_assembly == null)
            {
                s_assembly = Build();
            }
            return s_assembly;
        }

        private static Assembly Build()
        {
            AssemblyBuilder assembly = AppDomain.CurrentDomain.DefineDynamicAssembly(
                new AssemblyName("PresentationFramework"), AssemblyBuilderAccess.Run);
            ModuleBuilder module = assembly.DefineDynamicModule("PresentationFramework");

            EnumBuilder button = module.DefineEnum("System.Windows.MessageBoxButton", TypeAttributes.Public, typeof(int));
            button.DefineLiteral("OK", 0);
            Type buttonType = button.CreateType();

            EnumBuilder result = module.DefineEnum("System.Windows.MessageBoxResult", TypeAttributes.Public, typeof(int));
            result.DefineLiteral("None", 0);
            result.DefineLiteral("OK", 1);
            Type resultType = result.CreateType();

            TypeBuilder messageBox = module.DefineType("System.Windows.MessageBox",
                TypeAttributes.Public | TypeAttributes.Abstract | TypeAttributes.Sealed);
            MethodBuilder show = messageBox.DefineMethod("Show", MethodAttributes.Public | MethodAttributes.Static,
                resultType, new Type[] { typeof(string), typeof(string), buttonType });
            ILGenerator il = show.GetILGenerator();
            il.Emit(OpCodes.Ldc_I4_1);
            il.Emit(OpCodes.Ret);
            messageBox.CreateType();

            return assembly;
        }
    }
}
