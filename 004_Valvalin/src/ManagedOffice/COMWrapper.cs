using System;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Proxies;

namespace ManagedOffice
{
    /// <summary>
    /// Gives an object one of ManagedOffice's interfaces by late binding, as COM does: each
    /// property and method call on the interface is passed on by name to the wrapped object, and
    /// what comes back is wrapped in the interface type the call declares. Dispose releases the
    /// object.
    /// </summary>
    public class COMWrapper : RealProxy
    {
        private object target;

        private COMWrapper(object target, Type interfaceType)
            : base(interfaceType)
        {
            this.target = target;
        }

        /// <summary>
        /// Makes the object whose ProgId the interface carries ("Outlook.Application"). There is
        /// no COM registration here, so the class carrying that ProgId is taken from the assembly
        /// named by the ProgId's first part, found beside the program.
        /// </summary>
        public static object CreateInstance(Type interfaceType)
        {
            string progId = ComProgIdAttribute.GetAttribute(interfaceType).Value;
            Assembly assembly = Assembly.Load(progId.Substring(0, progId.IndexOf('.')));
            foreach (Type type in assembly.GetExportedTypes())
            {
                ProgIdAttribute attribute = (ProgIdAttribute)Attribute.GetCustomAttribute(type, typeof(ProgIdAttribute));
                if (attribute != null && attribute.Value == progId)
                    return Wrap(Activator.CreateInstance(type), interfaceType);
            }
            throw new COMException("Cannot create the component " + progId);
        }

        /// <summary>
        /// The object seen through the interface; null stays null.
        /// </summary>
        public static object Wrap(object obj, Type interfaceType)
        {
            if (obj == null)
                return null;
            return new COMWrapper(obj, interfaceType).GetTransparentProxy();
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            MethodInfo method = (MethodInfo)call.MethodBase;
            if (method.Name == "Dispose" && call.ArgCount == 0)
            {
                if (target != null && Marshal.IsComObject(target))
                    Marshal.ReleaseComObject(target);
                target = null;
                return new ReturnMessage(null, null, 0, call.LogicalCallContext, call);
            }
            if (target == null)
                return new ReturnMessage(new ObjectDisposedException(method.DeclaringType.Name), call);

            // COM passes enumerations as their numbers and wrapped objects as themselves.
            object[] args = call.Args;
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] is Enum)
                    args[i] = Convert.ChangeType(args[i], Enum.GetUnderlyingType(args[i].GetType()));
                else if (args[i] != null && RemotingServices.IsTransparentProxy(args[i]))
                    args[i] = ((COMWrapper)RemotingServices.GetRealProxy(args[i])).target;
            }

            object result;
            try
            {
                result = target.GetType().InvokeMember(method.Name, BindingFlags.InvokeMethod | BindingFlags.Public | BindingFlags.Instance, null, target, args);
            }
            catch (TargetInvocationException e)
            {
                return new ReturnMessage(e.InnerException, call);
            }
            catch (Exception e)
            {
                return new ReturnMessage(e, call);
            }

            Type returnType = method.ReturnType;
            if (result != null && returnType.IsEnum)
                result = Enum.ToObject(returnType, result);
            else if (result != null && returnType.IsInterface && !returnType.IsInstanceOfType(result))
                result = Wrap(result, returnType);
            else if (result != null && returnType != typeof(void) && !returnType.IsInstanceOfType(result))
                result = Convert.ChangeType(result, returnType);
            return new ReturnMessage(result, null, 0, call.LogicalCallContext, call);
        }
    }
}
