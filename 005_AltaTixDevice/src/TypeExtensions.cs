using System.Reflection;

namespace AltaTix.Device
{
    /// <summary>
    /// Reads the public static properties (DeviceName, Version, PortTypes, …) that every driver
    /// class declares again with <c>new</c>; the most derived declaration wins.
    /// </summary>
    public static class TypeExtensions
    {
        public static T GetStaticProperty<T>(this Type type, string name)
        {
            var property = FindStaticProperty(type, name);
            return property is null ? default! : (T)property.GetValue(null)!;
        }

        public static bool HasStaticProperty(this Type type, string name) => FindStaticProperty(type, name) is not null;

        private static PropertyInfo? FindStaticProperty(Type? type, string name)
        {
            for (; type is not null; type = type.BaseType)
            {
                var property = type.GetProperty(name, BindingFlags.Public | BindingFlags.Static | BindingFlags.DeclaredOnly);
                if (property is not null)
                {
                    return property;
                }
            }

            return null;
        }
    }
}
