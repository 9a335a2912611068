using System;

namespace Welvevik.VB.Comments
{
    /// <summary>
    ///   Create a new <include> attribute.
    /// </summary>
    [VBXC_Summary("Create a new <include> attribute.")]   [AttributeUsage(AttributeTargets.All & ~AttributeTargets.GenericParameter, Inherited = false, AllowMultiple = false)]
    public class VBXC_IncludeAttribute : Attribute
    {
        // Private variables.
        private string _filename;
        /// <summary>
        /// There is no parameterless constructor, so FileName and XPath are always supplied when
        /// the attribute is applied.
        /// </summary>
        private string _xPath;

        /// <summary>
        ///   Get or set the Filename.
        /// </summary>
        [VBXC_Summary("Get or set the Filename.")]   public string FileName
        {
            // Get the value.
            get { return _filename; }
            // Set the value.
            set { _filename = value; }
        }

        /// <summary>
        ///   Get or set the Xpath Statement needed to select the node from the FileName.
        /// </summary>
        [VBXC_Summary("Get or set the Xpath Statement needed to select the node from the FileName.")]   public string XPath
        {
            // Get the value.
            get { return _xPath; }
            // Set the value.
            set { _xPath = value; }
        }

        /// <summary>
        ///   Create a new <include> attribute.
        /// </summary>
        /// <param name = "filename">The name of the file containing the documentation.</param>
        /// <param name = "XPath">The XPath statement needed to select the element from the file.</param>
        [VBXC_Summary("Create a new <include> attribute.")]   public VBXC_IncludeAttribute([VBXC_Param("The name of the file containing the documentation.")]   string filename, [VBXC_Param("The XPath statement needed to select the element from the file.")]   string XPath)
        {
            // Remove the quote marks because of in old vb version allowing for the use of the filename="""".
            // Remove quote marks from the start.
            char quoteMarks;
            // Only the apostrophe character is trimmed, not the double quote.
            quoteMarks = '\'';
            // A null filename throws a NullReferenceException here. TrimStart removes every
            // leading apostrophe, so "''a.xml''" becomes "a.xml" once TrimEnd also runs.
            filename = filename.TrimStart(quoteMarks);
            // Remove Quote marks from the filename at the end.
            filename = filename.TrimEnd(quoteMarks);
            // Set the Filename.
            _filename = filename;
            // Set the XPATH statement.
            _xPath = XPath;
        }
    }
}
