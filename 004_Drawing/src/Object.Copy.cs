/*
 * Copies public instance property values from a source object onto a target by reflection, pairing
 * the properties by name and declared type. Target properties that the exclusion type also
 * declares by name are skipped, as are target properties without a setter.
 */
using System;
using System.Linq;

public static class ObjectExtensions
{
    public static void CopyFrom(this object obj, object source, Type excludePropertiesType = null)
    {
        var bindingFlags = System.Reflection.BindingFlags.Instance
                         | System.Reflection.BindingFlags.Public
                         | System.Reflection.BindingFlags.FlattenHierarchy;

        var excludeProperties = new string[] { };
        if (excludePropertiesType != null)
        {
            excludeProperties = excludePropertiesType.GetProperties(bindingFlags).Select(s => s.Name).ToArray();
        }

        // The key is name plus type, so a same-named property with a different type, such as int
        // Id against string Id, is not copied. A null target or source throws here or below.
        var dest = obj.GetType()
            .GetProperties(bindingFlags)
            .Where(s => s.CanWrite && !excludeProperties.Contains(s.Name))
            .ToDictionary(k => new System.Collections.Generic.KeyValuePair<string, Type>(k.Name, k.PropertyType), k => k);
        var src = source.GetType().GetProperties(bindingFlags).Where(s => s.CanRead);
        System.Reflection.PropertyInfo pi;
        foreach (var p in src)
        {
            if (dest.TryGetValue(new System.Collections.Generic.KeyValuePair<string, Type>(p.Name, p.PropertyType), out pi))
            {
                var infoo = pi.GetValue(obj);
                pi.SetValue(obj, p.GetValue(source));
            }
        }
    }


}
