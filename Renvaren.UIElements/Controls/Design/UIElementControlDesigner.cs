/*
 * Provides a Windows Forms control designer that checks a license at design time, hides the inner
 * component read from the designed component's UIControl property, and gives properties
 * style-driven default values. PreFilterProperties builds the cached style before base processing,
 * so derived designers already have it. PostFilterProperties reuses that same cached style to wrap
 * every property with a style default in a StyledPropertyDescriptor carrying a
 * DefaultValueAttribute. SelectionRules turns off resizing while the component's AutoSize is true.
 * The designer host and the style are each created once per designer instance.
 */
#region Using directives

using System;
using System.Collections;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using Renvaren.UIElements;

#endregion

namespace Renvaren.UIElements.Controls.Design
{
    ///<summary>
    ///Control designer for custom control.
    ///</summary>
    [LicenseProvider("Renvaren.License.RenvarenLicenseProvider, Renvaren.License, Version=1.0.0.0, Culture=neutral, PublicKeyToken=7444f602060105f9")]
    public class UIElementControlDesigner : ControlDesigner
    {
		#region fields

        /// <summary>
        /// Filled on first access to DesignerHost and reused afterwards.
        /// </summary>
        IDesignerHost m_designerHost;

        /// <summary>
        /// Built by GetComponentStyle from the first properties dictionary it receives. Later calls
        /// return it unchanged, whatever dictionary they pass.
        /// </summary>
        Renvaren.UIElements.Design.Theme.DesignStyle m_componentStyle;

		#endregion //fields

        #region ctors

        ///<summary>
        /// Creates a new control designer.
        ///</summary>
        public UIElementControlDesigner()
		{
		}

		#endregion //ctors

        #region public methods

        ///<summary>
        /// Initializes the designer with the specified component.
        ///</summary>
        public override void Initialize(IComponent component)
        {
            // Always call the base class implementation.
            base.Initialize(component);

            // The license check runs only in design-time usage mode.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
            {
                License l = null;
                try
                {
                    // An ArgumentException from Validate is treated like a missing license, so
                    // both cases end in the LicenseException below.
                    l = LicenseManager.Validate(typeof(UIElementControlDesigner), this.Component);
                }
                catch (ArgumentException)
                {
                    l = null;
                }
                if (l == null)
                {
                    throw new LicenseException(this.Component.GetType(), this.Component, this.Component.GetType().Name +
                        ": License provider not found. Please reinstall Renvaren MobileForms Toolkit.");
                }
            }

			//	Hides the UIControl
			if (Component != null)
			{
				// Adds DesignTimeVisibleAttribute(false) to the inner component through
				// TypeDescriptor, so designers that honor it do not show that component
				// separately.
				TypeDescriptor.AddAttributes(UIControl, new Attribute[] { new DesignTimeVisibleAttribute(false) });
			}
        }

        ///<summary>
        ///Returns properties.
        ///</summary>
        protected override void PreFilterProperties(IDictionary properties)
        {
            //	We need to create syle as first to be used in derived classes
            GetComponentStyle(Component, properties);

            //	base processing - base style is created but is not affected by prefiltering
            base.PreFilterProperties(properties);
        }

        ///<summary>
        ///Filters properties.
        ///</summary>
        protected override void PostFilterProperties(IDictionary properties)
        {
            // The keys are copied first because the loop replaces entries in properties, and a
            // dictionary must not change while its keys are being enumerated.
            object[] keys = new object[properties.Count];
            properties.Keys.CopyTo(keys, 0);

            //	Changes default values of same properties
			Renvaren.UIElements.Design.Theme.DesignStyle style = GetComponentStyle(Component, properties);
            foreach (object key in keys)
            {
                PropertyDescriptor propertyDescriptor = properties[key] as PropertyDescriptor;
                string propertyName = Convert.ToString(key);
                if (propertyDescriptor != null)
                {                //default value
                    // For example, if the style returns a color for "BackColor", that descriptor
                    // is wrapped with a DefaultValue of that color. A null result means the style
                    // has no default, and the descriptor is left as it is.
                    object defaultValue = style[propertyName];
                    if (defaultValue != null)
                    {
						Attribute attr = new DefaultValueAttribute(defaultValue);
                        properties[key] = new Renvaren.UIElements.Design.Theme.StyledPropertyDescriptor(
                            propertyDescriptor, DesignerHost, new Attribute[] { attr });
                    }
                }
            }

            base.PostFilterProperties(properties);
        }

		public override SelectionRules SelectionRules
		{
			get
			{
				SelectionRules rules = base.SelectionRules;
				if (this.Component != null)
				{
					PropertyDescriptor property = TypeDescriptor.GetProperties(this.Component)["AutoSize"];
					if (property != null)
					{
						// AutoSize must be a bool property, or this cast throws.
						bool autoSize = (bool)property.GetValue(this.Component);
						if (autoSize)
						{
							// Clears only the sizing flags, so moving and the other base rules
							// stay allowed.
							rules &= ~(SelectionRules.AllSizeable);
						}
					}
				}
				return rules;
			}
		}


        ///<summary>
        /// Gets the UIElement control.
        ///</summary>
        public System.ComponentModel.Component UIControl
        {
            get
            {
                // The result is null when the reflected value is not a Component.
                System.ComponentModel.Component control = ReflectionHelper.GetProperty(Component, "UIControl") as System.ComponentModel.Component;
				return control;
            }
        }

        #endregion //public members

        #region protected members

        /// <summary>
        /// Gets the designer host.
        /// </summary>
        protected IDesignerHost DesignerHost
        {
            get
            {
                if (m_designerHost == null)
                {
                    // Only a non-null service is cached, so a null result is requested again on
                    // the next access.
                    m_designerHost = GetService(typeof(IDesignerHost)) as IDesignerHost;
                }
                return m_designerHost;
            }
        }

        protected Renvaren.UIElements.Design.Theme.DesignStyle GetComponentStyle(object component, IDictionary properties)
		{
			if (m_componentStyle == null)
			{
				// Uses the site of the designer's own Component, not the site of the component
				// argument.
				m_componentStyle = new Renvaren.UIElements.Design.Theme.DesignStyle(Component.Site, component, properties);
				// Runs exactly once, right after creation, so derived designers can adjust style
				// values before any property reads them.
				PreFilterStyleValues(m_componentStyle);
			}
			return m_componentStyle;
		}

		/// <summary>
		/// Override hook; the default does nothing.
		/// </summary>
		protected virtual void PreFilterStyleValues(Renvaren.UIElements.Design.Theme.DesignStyle style)
		{
		}

 		#endregion //protected members

    }
}
