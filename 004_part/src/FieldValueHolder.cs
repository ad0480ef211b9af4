/*
 * Lazily yields, via reflection, each public instance field declared on FieldValueHolder itself,
 * cast to FieldValue.
 */
using System.Collections.Generic;
using System.Reflection;

internal sealed class FieldValueHolder {
    public IEnumerable<FieldValue> GetFieldValues() {
        FieldInfo[] fields = typeof(FieldValueHolder).GetFields(
            BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);

        foreach (FieldInfo field in fields) {
            // A non-null field value of another type makes this cast throw during enumeration.
            yield return (FieldValue)field.GetValue(this);
        }
    }
}
