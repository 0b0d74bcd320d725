using System;

public static class TypeExtensions
{
    public static object GetDefaultValue(this Type t)
    {
        // value Type but non-nullable
        if (t.IsValueType && Nullable.GetUnderlyingType(t) == null)
        {
            // The default of a non-nullable value type equals the instance made by its
            // parameterless constructor.
            return Activator.CreateInstance(t);
        }

        // null for reference type and Nullable<T>
        return null;
    }
}
