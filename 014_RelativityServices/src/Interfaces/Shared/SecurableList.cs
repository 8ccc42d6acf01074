/*
 * Holds the items a caller can view together with a flag for whether the list had secured items.
 */
namespace Relativity.Services.Interfaces.Shared
{
using System;
using System.Collections.Generic;

[Serializable]
    public class SecurableList<T>
    {
        public SecurableList()
        { }

        /// <summary>
        /// Keeps the given list itself rather than a copy, so later changes to it show here.
        /// </summary>
        public SecurableList(bool hasSecuredItems, List<T> viewableItems)
        {
            this.HasSecuredItems = hasSecuredItems;
            this.ViewableItems = viewableItems;
        }

        public bool HasSecuredItems
        {
            get;
            set;
        }

        public List<T> ViewableItems
        {
            get;
            set;
        }
    }
}
