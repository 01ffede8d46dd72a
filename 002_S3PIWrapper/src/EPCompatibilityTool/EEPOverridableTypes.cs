/*
 * Holds a fixed, sorted set of resource type IDs, each converted to T by
 * EEPOverridableTypeConverter.Parse, and lets callers enumerate it; EPCompatible builds one with T
 * = uint to choose which resource entries get new EP flags. The constructor fills the list once,
 * and Add and Remove are private. It implements both IEnumerable and IEnumerator, and the two
 * iterate independently: GetEnumerator returns the list's enumerator, while MoveNext, Current and
 * Reset move one index shared by all users of the object.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace S3PIWrapper.EPCompatibilityTool
{
    public class EEPOverridableTypes<T> : IEEPOverridableTypes<T>,
                    IEnumerable,
                    IEnumerator
    {
        private List<T> EPOverridableTypes;

        int CurrentIndex = -1;

        public EEPOverridableTypes()
        {
            initialize();
        }

        /// <summary>
        /// Add throws on a duplicate, so two values that parse to the same T make the constructor
        /// throw; Sort then uses Comparer&lt;T&gt;.Default, so enumeration runs in ascending order
        /// rather than the listed order.
        /// </summary>
        private void initialize()
        {
            EPOverridableTypes = new List<T>();

            Add(EEPOverridableTypeConverter.Parse<T>(0x319E4F1D));
            Add(EEPOverridableTypeConverter.Parse<T>(0x02DC343F));
            Add(EEPOverridableTypeConverter.Parse<T>(0x736884B1));
            Add(EEPOverridableTypeConverter.Parse<T>(0x03B4C61D));
            Add(EEPOverridableTypeConverter.Parse<T>(0x01661233));

            Add(EEPOverridableTypeConverter.Parse<T>(0xD382BF57));
            Add(EEPOverridableTypeConverter.Parse<T>(0x01D10F34));
            Add(EEPOverridableTypeConverter.Parse<T>(0x033A1435));
            Add(EEPOverridableTypeConverter.Parse<T>(0x220557DA));
            Sort();
        }

        private void Add(T key)
        {
            if (Contains(key))
            {
                throw new Exception("The specified key already exists");
            }

            EPOverridableTypes.Add(key);
        }

        private void Remove(T key)
        {
            if (Contains(key))
            {
                EPOverridableTypes.Remove(key);
            }
            else
            {
                throw new Exception("The specified key does not exist");
            }
        }

        private bool Contains(T key)
        {
            return EPOverridableTypes.Contains(key);
        }

        private void Sort()
        {
            EPOverridableTypes.Sort();
        }

        #region IEnumerator
        /// <summary>
        /// Reset puts the index before element 0, and MoveNext increments before it checks, so the
        /// first MoveNext yields element 0. foreach does not use this path, because GetEnumerator
        /// returns the list's own enumerator.
        /// </summary>
        public void Reset()
        {
            CurrentIndex = -1;
        }

        /// <summary>
        /// At index -1 (before the first MoveNext) or at Count (after MoveNext returned false) the
        /// list indexer throws ArgumentOutOfRangeException.
        /// </summary>
        public object Current
        {
            get { return EPOverridableTypes[CurrentIndex]; }
        }

        public bool MoveNext()
        {
            CurrentIndex++;
            if (CurrentIndex >= EPOverridableTypes.Count) return false;
            else return true;
        }
        #endregion

        #region IEnumerable
        public IEnumerator GetEnumerator()
        {
            return EPOverridableTypes.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
        #endregion
    }
}
