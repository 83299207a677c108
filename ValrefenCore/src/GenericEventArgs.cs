/*
 * Event arguments that carry one value of type T in the settable Item property.
 */
using System;

namespace Valrefen.Core
{
    public class GenericEventArgs<T> : EventArgs
    {
        #region  CONSTRUCTORS

        public GenericEventArgs()
        {
        }

        public GenericEventArgs(T item)
        {
            this.Item = item;
        }
        #endregion

        #region PROPERTIES

        public T Item { get; set; }

        #endregion
    }


}
