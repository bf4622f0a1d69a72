/*
 * Creates an I, using the Dispenser delegate when one is set, otherwise constructing C from the
 * given arguments.
 */
using System;

namespace Jallavik.Cms.DataIO
{
    public static class GenericFactory<I, C> where C : I
    {
        public static Func<object[], I> Dispenser { get; set; }

        public static I Get(params object[] args)
        {
            if (Dispenser != null)
            {
                return Dispenser(args);
            }
            return (I)Activator.CreateInstance(typeof(C), args);
        }
    }
}
