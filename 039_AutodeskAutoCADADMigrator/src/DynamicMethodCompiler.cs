using System;
using System.Reflection;
using System.Reflection.Emit;

namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// Compiles a getter of a field or property into a GetHandler, so that members are read
    /// without reflection on each call.
    /// </summary>
    internal static class DynamicMethodCompiler
    {
        internal static GetHandler CreateGetHandler(Type type, FieldInfo fieldInfo)
        {
            ILGenerator il;
            DynamicMethod method = CreateMethod(type, fieldInfo, out il);
            il.Emit(OpCodes.Ldfld, fieldInfo);
            return Finish(method, il, fieldInfo.FieldType);
        }

        /// <summary>
        /// A property with no getter or with parameters (an indexer) throws.
        /// </summary>
        internal static GetHandler CreateGetHandler(Type type, PropertyInfo propertyInfo)
        {
            MethodInfo getter = propertyInfo.GetGetMethod(true);
            if (getter == null || getter.GetParameters().Length > 0)
                throw new ArgumentException("The property " + propertyInfo.Name + " has no plain getter.");
            ILGenerator il;
            DynamicMethod method = CreateMethod(type, propertyInfo, out il);
            il.EmitCall(type.IsValueType ? OpCodes.Call : OpCodes.Callvirt, getter, null);
            return Finish(method, il, propertyInfo.PropertyType);
        }

        /// <summary>
        /// Starts a method object(object source) that loads the source as the owner type.
        /// </summary>
        private static DynamicMethod CreateMethod(Type type, MemberInfo member, out ILGenerator il)
        {
            var method = new DynamicMethod("Get" + member.Name, typeof(object), new[] { typeof(object) }, type.Module, true);
            il = method.GetILGenerator();
            il.Emit(OpCodes.Ldarg_0);
            il.Emit(type.IsValueType ? OpCodes.Unbox : OpCodes.Castclass, type);
            return method;
        }

        private static GetHandler Finish(DynamicMethod method, ILGenerator il, Type valueType)
        {
            if (valueType.IsValueType)
                il.Emit(OpCodes.Box, valueType);
            il.Emit(OpCodes.Ret);
            return (GetHandler)method.CreateDelegate(typeof(GetHandler));
        }
    }
}
