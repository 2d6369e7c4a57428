/*
 * Receives event calls through the IBaseManageEvents interface and hands each one to its own
 * public delegate field, one field per event. Code outside this class fills those fields. A call
 * whose field is still null returns without doing anything, so events with no subscriber are
 * dropped silently. Arguments pass through unchanged and in the same order, so each delegate type
 * has to match its method's parameters.
 */
namespace TorteNix {
    [global::System.Runtime.InteropServices.ClassInterfaceAttribute(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    [global::System.Runtime.InteropServices.TypeLibTypeAttribute(global::System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed partial class IBaseManageEvents_SinkHelper : IBaseManageEvents {
        /// <summary>
        /// Each delegate field can hold a combined delegate built with +=. Invoking it runs every
        /// target in order, and an exception thrown by one target stops the targets after it.
        /// </summary>
        public IBaseManageEvents_BasicFeatureEventHandler m_BasicFeatureDelegate;

        public IBaseManageEvents_BaseConfigEventHandler m_BaseConfigDelegate;

        public IBaseManageEvents_BaseModelInfoEventHandler m_BaseModelInfoDelegate;

        public IBaseManageEvents_BaseSoftDogEventHandler m_BaseSoftDogDelegate;

        public IBaseManageEvents_MatchStatusEventHandler m_MatchStatusDelegate;

        public IBaseManageEvents_ChannelEvaluateEventHandler m_ChannelEvaluateDelegate;

        public IBaseManageEvents_BaseIPAddressEventHandler m_BaseIPAddressDelegate;

        public IBaseManageEvents_BaseMACAddressEventHandler m_BaseMACAddressDelegate;

        public IBaseManageEvents_BaseMatchCodeEventHandler m_BaseMatchCodeDelegate;

        public IBaseManageEvents_BaseAddConfigEventHandler m_BaseAddConfigDelegate;

        public IBaseManageEvents_BaseMultichannelEventHandler m_BaseMultichannelDelegate;

        public IBaseManageEvents_BaseEnabledMobileBaseEventHandler m_BaseEnabledMobileBaseDelegate;

        public IBaseManageEvents_BaseSubnetMaskEventHandler m_BaseSubnetMaskDelegate;

        public IBaseManageEvents_BaseGatewayAddressEventHandler m_BaseGatewayAddressDelegate;

        /// <summary>
        /// The constructor sets this to zero, and nothing in this class reads or changes it
        /// afterward, so its meaning comes from whatever code assigns it.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// The six integers are forwarded in order, so a subscriber's first parameter receives a,
        /// its second b, and so on.
        /// </summary>
        public void BasicFeature(int a, int b, int c, int d, int e, int f) {
            if ((m_BasicFeatureDelegate != null)) {
                m_BasicFeatureDelegate(a, b, c, d, e, f);
                return;
            }
        }

        public void BaseConfig(int a, int b, int c, int d, int e) {
            if ((m_BaseConfigDelegate != null)) {
                m_BaseConfigDelegate(a, b, c, d, e);
                return;
            }
        }

        /// <summary>
        /// Only the last argument is a string; the four integers before it are forwarded unchanged.
        /// </summary>
        public void BaseModelInfo(int a, int b, int c, int d, string e) {
            if ((m_BaseModelInfoDelegate != null)) {
                m_BaseModelInfoDelegate(a, b, c, d, e);
                return;
            }
        }

        /// <summary>
        /// One integer and two strings are forwarded in order, so a subscriber must not swap b and
        /// c.
        /// </summary>
        public void BaseSoftDog(int a, string b, string c) {
            if ((m_BaseSoftDogDelegate != null)) {
                m_BaseSoftDogDelegate(a, b, c);
                return;
            }
        }

        public void MatchStatus(int a, int b, int c, int d, string e) {
            if ((m_MatchStatusDelegate != null)) {
                m_MatchStatusDelegate(a, b, c, d, e);
                return;
            }
        }

        public void ChannelEvaluate(int a, int b, int c, int d) {
            if ((m_ChannelEvaluateDelegate != null)) {
                m_ChannelEvaluateDelegate(a, b, c, d);
                return;
            }
        }

        /// <summary>
        /// The address arrives as a string alongside an integer, and no parsing or validation
        /// happens here.
        /// </summary>
        public void BaseIPAddress(int a, string b) {
            if ((m_BaseIPAddressDelegate != null)) {
                m_BaseIPAddressDelegate(a, b);
                return;
            }
        }

        public void BaseMACAddress(int a, string b) {
            if ((m_BaseMACAddressDelegate != null)) {
                m_BaseMACAddressDelegate(a, b);
                return;
            }
        }

        public void BaseMatchCode(int a, string b) {
            if ((m_BaseMatchCodeDelegate != null)) {
                m_BaseMatchCodeDelegate(a, b);
                return;
            }
        }

        public void BaseAddConfig(int a, int b, string c) {
            if ((m_BaseAddConfigDelegate != null)) {
                m_BaseAddConfigDelegate(a, b, c);
                return;
            }
        }

        /// <summary>
        /// Two booleans come before six integers. Because most arguments share a type, a subscriber
        /// that misorders its parameters would still compile and read the wrong values.
        /// </summary>
        public void BaseMultichannel(int a, bool b, bool c, int d, int e, int f, int g, int h) {
            if ((m_BaseMultichannelDelegate != null)) {
                m_BaseMultichannelDelegate(a, b, c, d, e, f, g, h);
                return;
            }
        }

        /// <summary>
        /// The boolean is forwarded as given, together with the integer that precedes it.
        /// </summary>
        public void BaseEnabledMobileBase(int a, bool b) {
            if ((m_BaseEnabledMobileBaseDelegate != null)) {
                m_BaseEnabledMobileBaseDelegate(a, b);
                return;
            }
        }

        public void BaseSubnetMask(int a, string b) {
            if ((m_BaseSubnetMaskDelegate != null)) {
                m_BaseSubnetMaskDelegate(a, b);
                return;
            }
        }

        /// <summary>
        /// Like the other address events, this one forwards an integer and an unparsed string.
        /// </summary>
        public void BaseGatewayAddress(int a, string b) {
            if ((m_BaseGatewayAddressDelegate != null)) {
                m_BaseGatewayAddressDelegate(a, b);
                return;
            }
        }

        /// <summary>
        /// The constructor is internal, so only code in this assembly can create the helper. Every
        /// delegate field starts as null and the cookie as zero, which makes every event a no-op
        /// until a subscriber is assigned.
        /// </summary>
        internal IBaseManageEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_BasicFeatureDelegate = null;
            this.m_BaseConfigDelegate = null;
            this.m_BaseModelInfoDelegate = null;
            this.m_BaseSoftDogDelegate = null;
            this.m_MatchStatusDelegate = null;
            this.m_ChannelEvaluateDelegate = null;
            this.m_BaseIPAddressDelegate = null;
            this.m_BaseMACAddressDelegate = null;
            this.m_BaseMatchCodeDelegate = null;
            this.m_BaseAddConfigDelegate = null;
            this.m_BaseMultichannelDelegate = null;
            this.m_BaseEnabledMobileBaseDelegate = null;
            this.m_BaseSubnetMaskDelegate = null;
            this.m_BaseGatewayAddressDelegate = null;
        }
    }
}
