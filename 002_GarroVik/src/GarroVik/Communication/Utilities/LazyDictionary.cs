/*
 * Serves values from a factory on first lookup and caches them in a concurrent dictionary. A key
 * counts as present when the optional validator accepts it, or when there is no validator. Count,
 * Keys, Values and enumeration see only values already created.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace GarroVik.Communication.Utilities
{

	public class LazyDictionary<TKey, TValue> : IReadOnlyDictionary<TKey, TValue>
	{
		readonly ConcurrentDictionary<TKey, TValue> _values;
		readonly Func<TKey, TValue> _valueFactory;
		readonly Func<TKey, bool> _keyValidator;

		public LazyDictionary(Func<TKey, TValue> valueFactory, Func<TKey, bool> keyValidator = null, IEqualityComparer<TKey> keyComparer = null)
		{

			if (valueFactory == null)
				throw new ArgumentNullException(nameof(valueFactory));

			if (keyComparer == null)
				keyComparer = EqualityComparer<TKey>.Default;

			_values = new ConcurrentDictionary<TKey, TValue>(keyComparer);
			_valueFactory = valueFactory;
			_keyValidator = keyValidator;
		}

		bool KeyIsValid(TKey key)
		{
			return _keyValidator == null || _keyValidator(key);
		}

		private TValue GetOrAdd(TKey key)
		{
			// Under concurrent first access the factory may run more than once for a key, but only
			// one result is stored and returned.
			return _values.GetOrAdd(key, _valueFactory);
		}

		public int Count
		{
			get
			{
				return _values.Count;
			}
		}

		public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
		{
			return _values.GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}


		public IEnumerable<TKey> Keys
		{
			get
			{
				return _values.Keys;
			}
		}

		public IEnumerable<TValue> Values
		{
			get
			{
				return _values.Values;
			}
		}

		/// <summary>
		/// True for any accepted key even before its value exists, so Keys may not yet list it.
		/// </summary>
		public bool ContainsKey(TKey key)
		{
			return KeyIsValid(key);
		}

		public bool TryGetValue(TKey key, out TValue value)
		{
			if (!ContainsKey(key))
			{
				value = default(TValue);
				return false;
			}
			value = GetOrAdd(key);
			return true;
		}

		public TValue this[TKey key]
		{
			get
			{
				// A rejected key throws before the factory runs, so nothing is cached for it.
				if (!ContainsKey(key))
					throw new KeyNotFoundException();
				return GetOrAdd(key);
			}
		}
	}
}
