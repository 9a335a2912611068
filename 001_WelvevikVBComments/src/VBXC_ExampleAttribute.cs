using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new 'example' attribute.
    /// </summary>
    [VBXC_Summary("Create a new 'example' attribute.")]   [AttributeUsage(AttributeTargets.All & ~AttributeTargets.GenericParameter, Inherited = false, AllowMultiple = true)]
    public class VBXC_ExampleAttribute : Attribute
    {
        // Private variables.
        private string m_description;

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
        ///   Create a new 'example' attribute.
        /// </summary>
        /// <param name = "description">The description to place inside the 'example' tag.</param>
        [VBXC_Summary("Create a new 'example' attribute.")]   public VBXC_ExampleAttribute([VBXC_Param("The description to place inside the 'example' tag.")]   string description)
        {
            // Set the default values.
            m_description = description;
        }
    }
}
