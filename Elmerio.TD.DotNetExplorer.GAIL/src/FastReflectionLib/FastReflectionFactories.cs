namespace FastReflectionLib
{
    /// <summary>
    /// One shared factory per kind of member, used by the caches on a miss.
    /// </summary>
    public static class FastReflectionFactories
    {
        public static ConstructorInvokerFactory ConstructorInvokerFactory { get; } = new ConstructorInvokerFactory();
        public static FieldAccessorFactory FieldAccessorFactory { get; } = new FieldAccessorFactory();
        public static MethodInvokerFactory MethodInvokerFactory { get; } = new MethodInvokerFactory();
    }
}
