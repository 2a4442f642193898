using System;
using System.Runtime.CompilerServices;

using System.Reflection;
using System.Runtime.InteropServices;

namespace ManagedOffice
{
    /// <summary>
    /// Links a COM interface to its event-sink interface and the GUID used to connect to the
    /// events.
    /// </summary>
    [AttributeUsage(AttributeTargets.Interface, Inherited = false, AllowMultiple = false)]
	public sealed class ComEventsAttribute : Attribute
	{
		private Type _eventSinkType;
		private Guid _eventsGuid;

        /// <summary>
        ///     Returns the <see cref="ComEventsAttribute"/> of the interface
        ///     that should be listened to for events, together with the
        ///     GUID of the event sink interface to call.
        /// </summary>
        /// <param name="interfaceType"></param>
        /// <returns></returns>
        public static ComEventsAttribute
        GetAttribute(Type interfaceType)
        {
            // Checks the interface itself first and only then its base interfaces. The first base
            // interface that carries the attribute wins.
            if (null == interfaceType) throw new ArgumentNullException("interfaceType");

            Type attributeType = typeof(ComEventsAttribute);
            object[] customAttributes = interfaceType.GetCustomAttributes(attributeType, false);

            if (null == customAttributes || 0 == customAttributes.Length)
            {
                Type[] interfaceTypes = interfaceType.GetInterfaces();
                for (int i = 0; i < interfaceTypes.Length; i++)
                {
                    interfaceType = interfaceTypes[i];
                    customAttributes = interfaceType.GetCustomAttributes(attributeType, false);
                    if (null != customAttributes && 0 != customAttributes.Length)
                        break;
                }
            }

            // Returns null, not an exception, when no attribute is found anywhere in the
            // hierarchy.
            if (null == customAttributes || 0 == customAttributes.Length)
                return null;
            return (ComEventsAttribute)customAttributes[0];
        }

        /// <summary>
        ///     Returns the GUID value of the given interface. The interface
        ///     must be a COM interface marked with the <see cref="GuidAttribute"/>.
        /// </summary>
        private static Guid
        GetGuid(Type interfaceType)
        {
            // Returns Guid.Empty for null, for a type that is not an interface, or for a missing
            // or malformed GuidAttribute.
            if (null == interfaceType || !interfaceType.IsInterface)
                return Guid.Empty;
            
            object[] customAttributes = interfaceType.GetCustomAttributes(typeof(GuidAttribute), false);
            if (null == customAttributes || 0 == customAttributes.Length)
                return Guid.Empty;
            GuidAttribute guidAttribute = (GuidAttribute)customAttributes[0];
            if (null == guidAttribute || null == guidAttribute.Value || 0 == guidAttribute.Value.Length)
                return Guid.Empty;

            // A malformed GUID string is swallowed and reported as Guid.Empty.
            try { return new Guid(guidAttribute.Value); }
            catch (FormatException) { }

            return Guid.Empty;
        }

        /// <summary>
        ///     Returns the GUID of the given interface. The given string can
        ///     be either a strigified GUID or a type name of an interface 
        ///     type with the GUID attribute.
        /// </summary>
        private static Guid
        GetGuid(string guid)
        {
            if (null == guid || 0 == guid.Length) return Guid.Empty;

            // The string is tried first as a GUID literal. Only when that fails is it resolved as
            // a type name, whose GuidAttribute then supplies the value.
            try { return new Guid(guid); }
            catch (FormatException) { }

            Type interfaceType = Type.GetType(guid);
            if (null != interfaceType)
                return GetGuid(interfaceType);

            return Guid.Empty;
        }

        /// <summary>
		/// Instanciates a new instance of ComEventsAttribute
		/// </summary>
		/// <param name="eventSink">Type of the event sink. 'eventSink' MUST be an 
		/// interface, and it MUST be a COM Interface (ie. have the attribute: 
		/// 'ComInterfaceType')</param>
		/// <param name="eventsGuid">'eventSink.GUID' SHOULD be equal to this Guid.</param>
		/// <remarks>
		/// This class is used to specify the connection between the event sink and
		/// the object that raises the events (eg. Excel's EventsSink and the application
		/// object).
		/// 
		/// If the eventSink Interface isn't at hand (because it has been obfuscated, or
		/// whatever), a string containing the interface's Guid can be used instead, please
		/// refer to the documentation for the relevant constructor.
		/// </remarks>
		[ CLSCompliant( false ) ]
        public ComEventsAttribute(Type eventSinkType, Guid eventsGuid)
		{
			_eventSinkType	= eventSinkType;
            _eventsGuid = eventsGuid;
		}

        /// <summary>
        /// Instanciates a new instance of ComEventsAttribute
        /// </summary>
        /// <param name="eventSink">Type of the event sink. 'eventSink' MUST be an 
        /// interface, and it MUST be a COM interface (ie. have the attribute: 
        /// 'ComInterfaceType')</param>
        /// <param name="eventsGuid">A String representing the Guid of 'eventSink'</param>
        /// <remarks>
        /// This class is used to specify the connection between the event sink and
        /// the object that raises the events (eg. Excel's EventsSink and the application
        /// object).
        /// 
        /// If the eventSink Interface isn't at hand (because it has been obfuscated, or
        /// whatever), a string containing the interface's Guid can be used instead, please
        /// refer to the documentation for the relevant constructor.
        /// </remarks>
        [CLSCompliant(false)]
        public ComEventsAttribute(Type eventSinkType, string eventsGuid)
        {
            _eventSinkType = eventSinkType;
            _eventsGuid = GetGuid(eventsGuid);
        }

        /// <summary>
        /// Instanciates a new instance of ComEventsAttribute
        /// </summary>
        /// <param name="eventSink">Name of the event sink. 'eventSink' MUST be an 
        /// interface, and it MUST be a COM interface (ie. have the attribute: 
        /// 'ComInterfaceType')</param>
        /// <param name="eventsGuid">A Guid of 'eventSink'</param>
        /// <remarks>
        /// This class is used to specify the connection between the event sink and
        /// the object that raises the events (eg. Excel's EventsSink and the application
        /// object).
        /// </remarks>
        [CLSCompliant(false)]
        public ComEventsAttribute(string eventSinkType, Guid eventsGuid)
        {
            // Type.GetType returns null for a name it cannot resolve, which leaves EventSinkType
            // null without an error.
            _eventSinkType = Type.GetType(eventSinkType);
            _eventsGuid = eventsGuid;
        }

        /// <summary>
        /// Instanciates a new instance of ComEventsAttribute
        /// </summary>
        /// <param name="eventSink">Name of the event sink. 'eventSink' MUST be an 
        /// interface, and it MUST be a COM interface (ie. have the attribute: 
        /// 'ComInterfaceType')</param>
        /// <param name="eventsGuid">A String representing the Guid of 'eventSink'</param>
        /// <remarks>
        /// This class is used to specify the connection between the event sink and
        /// the object that raises the events (eg. Excel's EventsSink and the application
        /// object).
        /// </remarks>
        [CLSCompliant(false)]
        public ComEventsAttribute(string eventSinkType, string eventsGuid)
        {
            _eventSinkType = Type.GetType(eventSinkType);
            _eventsGuid = GetGuid(eventsGuid);
        }

        /// <summary>
        ///     Instanciates a new instance of ComEventsAttribute
        /// </summary>
        /// <param name="eventSink">Type of the event sink. 'eventSink' MUST be an 
        /// interface, and it MUST be a COM Interface (ie. have the attribute: 
        /// 'ComInterfaceType')</param>
        /// <param name="interfaceType">Type of an interface that derives
        /// from 'eventSink'. 'interfaceType' MUST be an interface, and it 
        /// MUST be a COM Interface (ie. have the attribute: 'ComInterfaceType',
        /// the property 'Guid' from it is used to identify the interface version).
        /// </param>
        /// <remarks>
        /// In the .NET world, interfaces can be derived, irrespective of the Guid
        /// - the Guid is only used to identity versions between COM and .NET. In
        /// general, that means that if you apply this attribute to a particular interface,
        /// it will no longer apply to all of the derived interfaces. To overcome this 
        /// 'interfaceType' comes in to play. 'interfaceType' is the type of an interface
        /// that derives from eventSink (directly or indirectly) - it is the versioning 
        /// attribution of 'interfaeType' that is used to determine what version of the event
        /// sink to use on a COM object.
        /// </remarks>
        [CLSCompliant(false)]
        public ComEventsAttribute(Type eventSinkType, Type interfaceType)
        {
            _eventSinkType = eventSinkType;
            // The GUID comes from the interface that derives from the sink, not from the sink
            // itself, so each version of the interface picks out its own sink version.
            _eventsGuid = GetGuid(interfaceType);
        }

        /// <summary>
        ///     Instanciates a new instance of ComEventsAttribute
        /// </summary>
        /// <remarks>See <see cref="ComEventsAttribute(Type,Type)"/> 
        /// for a full description</remarks>
        [CLSCompliant(false)]
        public ComEventsAttribute(string eventSinkType, Type interfaceType)
        {
            _eventSinkType = Type.GetType(eventSinkType);
            _eventsGuid = GetGuid(interfaceType);
        }

        public Type EventSinkType
		{
			get { return _eventSinkType; }
		}

        public Guid EventsGuid
		{
			get { return _eventsGuid; }
		}
	}
}
