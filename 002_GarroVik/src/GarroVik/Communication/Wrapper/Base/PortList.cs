/*
 * A list of ports whose own members each take a private lock; enumeration, lookup and removal work
 * on port names. Name matching ignores case under the invariant culture. Contains, GetItem and
 * Remove call each other while holding the lock, which works because C# locks are reentrant. Add,
 * AddRange and the indexer hide the List members with "new", so calls made through a List<IPort>
 * or interface reference reach the base members and do not take this lock, and neither do base
 * members such as Insert or RemoveAt.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarroVik.Communication.USB;
using GarroVik.Communication.Utilities;

namespace GarroVik.Communication.Wrapper.Base
{
    public class PortList : List<IPort>, IEnumerable<String>, ICloneable
    {
        private readonly object _lock = new object();

        /// <summary>
        /// A foreach over a PortList variable uses this method and yields names rather than ports.
        /// The lock is held from the first MoveNext until the enumeration ends or is disposed, so
        /// other threads block on this list's locked members in the meantime.
        /// </summary>
        public IEnumerator<String> GetEnumerator()
        {
            lock (_lock)
            {
                IPort[] sourceArray = ToArray();
                foreach (IPort port in sourceArray)
                {
                    yield return port.PortName.ToString();
                }
            }
        }

        private IEnumerator<String> IEnumerable_GetEnumerator()
        {
            lock (_lock)
            {
                IPort[] sourceArray = ToArray();
                foreach (IPort port in sourceArray)
                {
                    yield return port.PortName.ToString();
                }
            }
        }

        public bool Contains(String portName)
        {
            lock (_lock)
            {
                // Names come back upper-cased, but the comparison ignores case anyway; a null
                // portName matches nothing.
                return ToPortNameList().Any(s => s.Equals(portName, StringComparison.InvariantCultureIgnoreCase));
            }
        }

        /// <summary>
        /// Returns the first port whose name matches ignoring case, or null when there is none.
        /// </summary>
        public IPort GetItem(String portName)
        {
            lock (_lock)
            {
                IPort[] sourceArray = ToArray();
                foreach (IPort port in sourceArray)
                {
                    if (port.PortName.Equals(portName, StringComparison.InvariantCultureIgnoreCase))
                    {
                        return port;
                    }
                }
                return null;
            }
        }

        public bool Remove(String portName)
        {
            lock (_lock)
            {
                // Looks up the first port with a matching name and removes that object; returns
                // false when no name matches.
                if (Contains(portName))
                    return base.Remove(GetItem(portName));
                return false;
            }
        }

        public void Sort()
        {
            lock (_lock)
            {
                // Sorts the ports in place by port type using the external comparer.
                base.Sort(new GarroVik.Communication.Wrapper.PortList.PortTypeComparer<IPort>());
            }
        }

        public List<String> ToSortedPortNameList()
        {
            lock(_lock)
            {
                List<String> names = ToPortNameList();
                // Natural order puts "COM2" before "COM10", where plain string order would not.
                names.Sort(new NaturalComparer<string>());
                return names;
            }
        }

        public List<String> ToPortNameList()
        {
            lock (_lock)
            {
                // Takes a snapshot and upper-cases each name, so "com3" is listed as "COM3".
                return ToArray().Select(o => o.PortName.ToUpper()).ToList();
            }
        }

        public new void Add(IPort item)
        {
            lock (_lock)
            {
                base.Add(item);
            }
        }

        public new void AddRange(IEnumerable<IPort> collection)
        {
            lock (_lock)
            {
                base.AddRange(collection);
            }
        }


        public new IPort this[int index]
        {
            get
            {
                lock (_lock)
                {
                    return base[index];
                }
            }
            set
            {
                lock (_lock)
                {
                    base[index] = value;
                }
            }
        }

        /// <summary>
        /// Shallow copy with its own list and lock; the ports themselves are shared with the
        /// original.
        /// </summary>
        public object Clone()
        {
            // The clone is filled from a snapshot taken under this list's lock, so it keeps the
            // current order.
            lock (_lock)
            {
                PortList clone = new PortList();
                clone.AddRange(ToArray());
                return clone;
            }
        }
    }
}
