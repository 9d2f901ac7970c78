// Stand-in for XLabs.Ioc (XLabs is not served): the static Resolver that the app's code resolves its
// services from, and SimpleContainer, a small working container that the Resolver is set to.
using System;
using System.Collections.Generic;
using System.Linq;

namespace XLabs.Ioc
{
    public interface IResolver
    {
        T Resolve<T>() where T : class;
    }

    public interface IDependencyContainer
    {
        IDependencyContainer Register<T>(T instance) where T : class;
        IDependencyContainer Register<T>(Func<IResolver, T> factory) where T : class;
        IDependencyContainer Register<T, TImpl>() where T : class where TImpl : class, T;
        IResolver GetResolver();
    }

    /// <summary>
    /// Holds one way of making each registered type; a type that was never registered resolves to null.
    /// </summary>
    public class SimpleContainer : IDependencyContainer, IResolver
    {
        private readonly Dictionary<Type, Func<IResolver, object>> registrations = new Dictionary<Type, Func<IResolver, object>>();

        public IDependencyContainer Register<T>(T instance) where T : class
        {
            return Add(typeof(T), r => instance);
        }

        public IDependencyContainer Register<T>(Func<IResolver, T> factory) where T : class
        {
            return Add(typeof(T), factory);
        }

        /// <summary>
        /// Each resolve makes a new TImpl through its public constructor with the most parameters,
        /// each resolved from this container.
        /// </summary>
        public IDependencyContainer Register<T, TImpl>() where T : class where TImpl : class, T
        {
            var constructor = typeof(TImpl).GetConstructors().OrderByDescending(c => c.GetParameters().Length).First();
            return Add(typeof(T), r => constructor.Invoke(constructor.GetParameters().Select(p => Resolve(p.ParameterType)).ToArray()));
        }

        public IResolver GetResolver()
        {
            return this;
        }

        public T Resolve<T>() where T : class
        {
            return (T)Resolve(typeof(T));
        }

        private object Resolve(Type type)
        {
            Func<IResolver, object> make;
            lock (registrations)
            {
                if (!registrations.TryGetValue(type, out make))
                    return null;
            }
            return make(this);
        }

        private IDependencyContainer Add(Type type, Func<IResolver, object> make)
        {
            lock (registrations)
            {
                registrations[type] = make;
            }
            return this;
        }
    }

    public static class Resolver
    {
        private static IResolver current;

        public static bool IsSet
        {
            get { return current != null; }
        }

        public static void SetResolver(IResolver resolver)
        {
            current = resolver;
        }

        public static T Resolve<T>() where T : class
        {
            if (current == null)
                throw new InvalidOperationException("The resolver has not been set.");
            return current.Resolve<T>();
        }
    }
}
