using System;
namespace ManagedOffice
{
    // Summary:
    //     Designates the COM "ProgID" for an interface.
    //     
    // 
    // Remarks:
    //     For example,
    //     
    //      [ComProgIdAttribute ("Adobe.AcroPDF" )]
    //     public interface IConverter
    //     
    [AttributeUsage(AttributeTargets.Interface, Inherited = false, AllowMultiple = false)]
    public sealed class ComProgIdAttribute : Attribute
    {
        private string _value;

        // Summary:
        //     Finds the attribute on an interface or, failing that, on the interfaces it inherits.
        // Parameters:
        //   interfaceType:
        //     Type of the interface.
        //
        // Returns:
        //     The attribute found on the interface, or null if not found.
        //
        // Exceptions:
        //   System.ArgumentNullException:
        //     Thrown when passed-in argument is null.
        public static ComProgIdAttribute GetAttribute(Type interfaceType)
        {
            if (null == interfaceType) { throw new ArgumentNullException("interfaceType"); }
            Type typeFromHandle = typeof(ComProgIdAttribute);
            object[] customAttributes = interfaceType.GetCustomAttributes(typeFromHandle, false);
            if ((null == customAttributes) || (0 == customAttributes.Length))
            {
                // Only the interface's own attribute is checked first; inherited interfaces are
                // checked in the order GetInterfaces returns them, and the first one carrying the
                // attribute wins.
                foreach (Type type2 in interfaceType.GetInterfaces())
                {
                    customAttributes = type2.GetCustomAttributes(typeFromHandle, false);
                    if ((null != customAttributes) && (0 != customAttributes.Length)) { break; }
                }
            }
            // Null here means neither the interface nor any interface it inherits carries the
            // attribute.
            if ((null == customAttributes) || (0 == customAttributes.Length)) { return null; }
            // AllowMultiple is false, so at most one attribute sits on a type and the first entry
            // is the only one.
            return (ComProgIdAttribute)customAttributes[0];
        }

        // Summary:
        //     Constructor.
        //
        // Parameters:
        //   value:
        //     The value of the desired property in the ComProgId attribute.
        public ComProgIdAttribute(string value) { _value = value; }
        // Summary:
        //     The Value property of the ComProgId attribute.
        public string Value { get { return _value; } }
    }
}
