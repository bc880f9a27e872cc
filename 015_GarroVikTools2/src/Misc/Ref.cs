/*
 * Ref<T> holds one value in a mutable object that several holders can share; implicit conversions
 * wrap and unwrap it, and ToString gives an empty string for null.
 */
namespace GarroVik.Tools2.Misc
{
    public class Ref<T>
    {
        public Ref() { }

        public Ref(T value)
        {
            Value = value;
        }

        public T Value { get; set; }

        public override string ToString()
        {
            T value = Value;
            return value != null ? value.ToString() : "";
        }

        public static implicit operator T(Ref<T> r) => r.Value;
        public static implicit operator Ref<T>(T value) => new Ref<T>(value);
    }
}
