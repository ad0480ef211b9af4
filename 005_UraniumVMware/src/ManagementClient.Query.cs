#region

using System.Collections.Generic;
using System.Reflection;

#endregion

internal sealed class SettingsHolder {
    #region Methods

    /// <summary>
    /// Returns the value of each public instance field declared on this class.
    /// </summary>
    /// <returns>The field values</returns>
    public IEnumerable<FieldValue> GetFieldValues()
    {
        // Reflection does not guarantee field order, so callers must not rely on values arriving
        // in declaration order.
        FieldInfo[] fields = typeof(SettingsHolder).GetFields(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public);
        foreach (FieldInfo field in fields)
        {
            // Every public field must hold a FieldValue; any other field type makes this cast
            // throw during enumeration.
            yield return (FieldValue)field.GetValue(this);
        }
    }

    #endregion
}
