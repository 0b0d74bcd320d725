// Stand-in for the DynamicInterfaceProxy library (not served): DynamicProxy, DynamicInterfaceImplementor
// and DynamicProxyFactory, the members 012's Kernel and DynamicDataComponentSystemsProxy call. The
// interface type is built by Castle.Core's DynamicProxy; each call on it is handed to the proxy's Try… methods.
using System;
using System.Dynamic;
using Castle.DynamicProxy;

namespace DynamicInterfaceProxy
{
    /// <summary>Receives the members of the interface it stands behind; a False answer makes the call fail.</summary>
    public abstract class DynamicProxy : DynamicObject
    {
        protected virtual bool TryGetMember(Type interfaceType, string name, out object result) { result = null; return false; }
        protected virtual bool TrySetMember(Type interfaceType, string name, object value) => false;
        protected virtual bool TryInvokeMember(Type interfaceType, string name, object[] args, out object result) { result = null; return false; }
        protected virtual bool TrySetEvent(Type interfaceType, string name, object value) => false;

        internal object Dispatch(Type interfaceType, System.Reflection.MethodInfo method, object[] args)
        {
            object result = null;
            var name = method.Name;
            bool done;
            if (method.IsSpecialName && name.StartsWith("get_") && args.Length == 0)
                done = TryGetMember(interfaceType, name.Substring(4), out result);
            else if (method.IsSpecialName && name.StartsWith("set_") && args.Length == 1)
                done = TrySetMember(interfaceType, name.Substring(4), args[0]);
            else if (method.IsSpecialName && (name.StartsWith("add_") || name.StartsWith("remove_")))
                done = TrySetEvent(interfaceType, name.Substring(name.IndexOf('_') + 1), name.StartsWith("add_") ? args[0] : null);
            else
                done = TryInvokeMember(interfaceType, name, args, out result);
            if (!done) throw new MissingMemberException(interfaceType.FullName, name);
            return result;
        }

        // The DynamicObject side: late-bound calls on the proxy itself go the same way, without an interface.
        public override bool TryGetMember(GetMemberBinder binder, out object result) => TryGetMember(null, binder.Name, out result);
        public override bool TrySetMember(SetMemberBinder binder, object value) => TrySetMember(null, binder.Name, value);
        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result) => TryInvokeMember(null, binder.Name, args, out result);
    }

    /// <summary>Builds objects that implement an interface and hand every call to a DynamicProxy.</summary>
    public class DynamicInterfaceImplementor
    {
        private static readonly ProxyGenerator Generator = new ProxyGenerator();

        public object CreateInterfaceImplementation(Type interfaceType, DynamicProxy proxy)
        {
            if (!interfaceType.IsInterface) throw new ArgumentException($"{interfaceType.FullName} is not an interface.", nameof(interfaceType));
            return Generator.CreateInterfaceProxyWithoutTarget(interfaceType, new Forwarder(proxy));
        }

        private sealed class Forwarder : IInterceptor
        {
            private readonly DynamicProxy _proxy;
            public Forwarder(DynamicProxy proxy) { _proxy = proxy; }
            public void Intercept(IInvocation invocation) =>
                invocation.ReturnValue = _proxy.Dispatch(invocation.Method.DeclaringType, invocation.Method, invocation.Arguments);
        }
    }

    /// <summary>Creates a TProxy from the given constructor arguments and hands it out behind an interface.</summary>
    public class DynamicProxyFactory<TProxy> where TProxy : DynamicProxy
    {
        private readonly DynamicInterfaceImplementor _implementor;

        public DynamicProxyFactory(DynamicInterfaceImplementor implementor)
        {
            _implementor = implementor ?? throw new ArgumentNullException(nameof(implementor));
        }

        public TInterface CreateDynamicProxy<TInterface>(params object[] constructorArguments)
        {
            var proxy = (TProxy)Activator.CreateInstance(typeof(TProxy), constructorArguments);
            return (TInterface)_implementor.CreateInterfaceImplementation(typeof(TInterface), proxy);
        }
    }
}
