/*
 * Defines a converter that turns an object into a requested Type, returned as object.
 */
using System;

public interface IValueConverter
{
    object Convert(object value, Type resultType);
}
