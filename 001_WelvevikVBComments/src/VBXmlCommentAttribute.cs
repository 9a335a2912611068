using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new VBXmlComment, This object is a shortcut to creating a Summary and Remarks Separately. You can also set if the class is Thread Safe.
    /// </summary>
    [VBXmlComment("Create a new VBXmlComment, This object is a shortcut to creating a Summary and Remarks Separately. You can also set if the class is Thread Safe.")]   [AttributeUsage(AttributeTargets.All & ~AttributeTargets.GenericParameter, Inherited = false, AllowMultiple = false)]
    public class VBXmlCommentAttribute : Attribute
    {
        // Local variables.
        string m_summary;
        /// <summary>
        /// Remarks stays empty unless a constructor that takes remarks is used or the Remarks
        /// property is set.
        /// </summary>
        string m_remarks;
        /// <summary>
        /// ThreadSafe has no public property, so only the constructors set it and the attribute's
        /// public members never expose it.
        /// </summary>
        bool m_ThreadSafe;

        /// <summary>
        ///   Get the Summary of the object.
        /// </summary>
        [VBXC_Summary("Get the Summary of the object.")]   public string Summary
        {
            // Get the value.
            get { return m_summary; }
            // Set the value.
            set { m_summary = value; }
        }

        /// <summary>
        ///   Get the Remarks of the object.
        /// </summary>
        [VBXC_Summary("Get the Remarks of the object.")]   public string Remarks
        {
            // Get the value.
            get { return m_remarks; }
            // Set the value.
            set { m_remarks = value; }
        }

        /// <summary>
        ///   Create a new Comment Attribute with just a summary attribute.
        /// </summary>
        [VBXC_Summary("Create a new Comment Attribute with just a summary attribute.")]   public VBXmlCommentAttribute()
        {
            // Set the default values.
            m_summary = "";
            // Empty strings rather than null, so a reader of the parameterless form gets "" for
            // both texts.
            m_remarks = "";
            // False is the same as the field's default, so attributes that don't pass threadSafe
            // report it as not thread safe.
            m_ThreadSafe = false;
        }

        /// <summary>
        ///   Create a new Comment Attribute with just a summary attribute.
        /// </summary>
        /// <param name = "summary">The Item Summary.</param>
        [VBXC_Summary("Create a new Comment Attribute with just a summary attribute.")]   public VBXmlCommentAttribute([VBXC_Param("The Item Summary.")]   string summary)
        {
            // Set the default values.
            m_summary = "";
            // The defaults are replaced just below, so they only matter if the assignment is
            // removed; a null summary is stored as null.
            m_remarks = "";
            // Remarks keeps this empty string because this constructor takes no remarks.
            m_ThreadSafe = false;

            // Set the variable.
            m_summary = summary;
        }

        /// <summary>
        ///   Create a new Comment Attribute with just a summary attribute.
        /// </summary>
        /// <param name = "summary">The Item Summary.</param>
        /// <param name = "remarks">The Item Remarks</param>
        [VBXC_Summary("Create a new Comment Attribute with just a summary attribute.")]   public VBXmlCommentAttribute([VBXC_Param("The Item Summary.")]   string summary, [VBXC_Param("The Item Remarks.")]   string remarks)
        {
            // Set the default values.
            m_summary = "";
            // The defaults are written first, then overwritten by the arguments below.
            m_remarks = "";
            m_ThreadSafe = false;

            // Set the variable.
            m_summary = summary;
            // A null remarks argument replaces the empty default with null.
            m_remarks = remarks;
        }

        /// <summary>
        ///   Create a new Comment Attribute with just a summary attribute.
        /// </summary>
        /// <param name = "summary">The Item Summary.</param>
        /// <param name = "threadSafe">Is the class Thread Safe.</param>
        [VBXC_Summary("Create a new Comment Attribute with just a summary attribute.")]   public VBXmlCommentAttribute([VBXC_Param("The Item Summary.")]   string summary, [VBXC_Param("Is the class Thread Safe.")]   bool threadSafe)
        {
            // Set the default values.
            m_summary = "";
            // Remarks stays empty here; set the Remarks property to add remarks alongside
            // threadSafe.
            m_remarks = "";
            m_ThreadSafe = false;

            // Set the variable.
            m_summary = summary;
            // This is the only way, along with the three-argument constructor, to set the flag to
            // true.
            m_ThreadSafe = threadSafe;
        }

        /// <summary>
        ///   Create a new Comment Attribute with just a summary attribute.
        /// </summary>
        /// <param name = "summary">The Item Summary.</param>
        /// <param name = "remarks">The Item Remarks.</param>
        /// <param name = "threadSafe">Is the class Thread Safe.</param>
        [VBXC_Summary("Create a new Comment Attribute with just a summary attribute.")]   public VBXmlCommentAttribute([VBXC_Param("The Item Summary.")]   string summary, [VBXC_Param("The Item Remarks.")]   string remarks, [VBXC_Param("Is the class Thread Safe.")]   bool threadSafe)
        {
            // Set the default values.
            m_summary = "";
            // Every constructor resets all three fields first, so none of them is left unset
            // whichever overload is used.
            m_remarks = "";
            m_ThreadSafe = false;

            // Set the variable.
            m_summary = summary;
            // Null arguments are stored as given, replacing the empty defaults.
            m_remarks = remarks;
            // This overrides the false default set above.
            m_ThreadSafe = threadSafe;
        }
    }
}
