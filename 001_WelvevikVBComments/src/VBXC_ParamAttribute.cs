using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'param' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'param' attribute.")]   [AttributeUsage(AttributeTargets.Constructor | AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Event | AttributeTargets.Parameter | AttributeTargets.Delegate, Inherited = false, AllowMultiple = true)]
    public class VBXC_ParamAttribute : Attribute
    {
        // Private variables.
        private string m_name;
        /// <summary>
        /// AllowMultiple is true, so one method can list several param attributes, one for each
        /// parameter name.
        /// </summary>
        private string m_description;

        /// <summary>
        ///   Get or set the Name.
        /// </summary>
        [VBXC_Summary("Get or set the Name.")]   public string Name
        {
            // Get the value.
            get { return m_name; }
            // Set the value.
            set { m_name = value; }
        }

        /// <summary>
        ///   Get or set the description.
        /// </summary>
        [VBXC_Summary("Get or set the description.")]   public string Description
        {
            // Get the value.
            get { return m_description; }
            // Set the value.
            set { m_description = value; }
        }

        /// <summary>
        ///   Create a new 'param' attribute.
        /// </summary>
        private VBXC_ParamAttribute()
        {
            // Set the default values.
            m_name = "";
            // Because this constructor is private, the attribute can't be applied without a
            // description.
            m_description = "";
        }

        /// <summary>
        ///   Create a new 'param' element.
        /// </summary>
        /// <param name = "description">The description you wish to show in the parameter.</param>
        [VBXC_Summary("Create a new 'param' element.")]   public VBXC_ParamAttribute([VBXC_Param("The description you wish to show in the parameter.")]   string description)
        {
            // Set the default values.
            m_name = "";
            // Name stays "" with this overload, which suits the attribute when it is placed
            // directly on a parameter, where the name comes from that parameter.
            m_description = "";
            // Set the private variables.
            m_description = description;
        }

        /// <summary>
        ///   Create a new 'param' element.
        /// </summary>
        /// <param name = "name">The name of the parameter to set. This is only used if you are applying this attribute to the method and not before the parameter itself.</param>
        /// <param name = "description">The description you wish to show in the parameter.</param>
        [VBXC_Summary("Create a new 'param' element.")]   public VBXC_ParamAttribute([VBXC_Param("The name of the parameter to set. This is only used if you are applying this attribute to the method and not before the parameter itself.")]   string name, [VBXC_Param("The description you wish to show in the parameter.")]   string description)
        {
            // Set the default values.
            m_name = "";
            // The defaults are overwritten below; null arguments are stored as null.
            m_description = "";
            // Set the private variables.
            m_name = name;
            // When the attribute is applied to the method, the name given above ties this
            // description to one parameter.
            m_description = description;
        }
    }
}
