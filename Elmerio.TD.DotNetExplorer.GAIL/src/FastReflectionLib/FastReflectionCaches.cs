namespace FastReflectionLib
{
    /// <summary>
    /// One shared cache per kind of member, used by the extension methods.
    /// </summary>
    public static class FastReflectionCaches
    {
        public static MethodInvokerCache MethodInvokerCache { get; } = new MethodInvokerCache();
        public static PropertyAccessorCache PropertyAccessorCache { get; } = new PropertyAccessorCache();
        public static FieldAccessorCache FieldAccessorCache { get; } = new FieldAccessorCache();
        public static ConstructorInvokerCache ConstructorInvokerCache { get; } = new ConstructorInvokerCache();
    }
}
