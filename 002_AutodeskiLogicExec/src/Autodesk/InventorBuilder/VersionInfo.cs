namespace Autodesk.InventorBuilder
{
    /// <summary>
    /// Every member is a const, so its value is copied into each assembly that reads it at compile
    /// time. Edits here reach those callers only after they are rebuilt.
    /// </summary>
    static class VersionInfo
    {
        /// <summary>
        /// The assembly version in the format "&lt;Major&gt;.&lt;Minor&gt;.&lt;BuildNumber&gt;.&lt;Revision&gt;".
        /// </summary>
        public const string AssemblyVersion = "22.20.22000.0000";
        /// <summary>
        /// All notices share the same end year, so moving that year means editing every constant.
        /// The © and dash characters are literal source text, so the file's encoding must keep them
        /// intact.
        /// </summary>
        public const string CopyRightFrom1996 = @"Copyright © 1996–2017 Autodesk, Inc.";
        public const string CopyRightFrom1997 = @"Copyright © 1997–2017 Autodesk, Inc.";
        public const string CopyRightFrom1998 = @"Copyright © 1998–2017 Autodesk, Inc.";
        public const string CopyRightFrom1999 = @"Copyright © 1999–2017 Autodesk, Inc.";
        public const string CopyRightFrom2000 = @"Copyright © 2000–2017 Autodesk, Inc.";
        public const string CopyRightFrom2001 = @"Copyright © 2001–2017 Autodesk, Inc.";
        public const string CopyRightFrom2002 = @"Copyright © 2002–2017 Autodesk, Inc.";
        public const string CopyRightFrom2003 = @"Copyright © 2003–2017 Autodesk, Inc.";
        public const string CopyRightFrom2004 = @"Copyright © 2004–2017 Autodesk, Inc.";
        public const string CopyRightFrom2005 = @"Copyright © 2005–2017 Autodesk, Inc.";
        public const string CopyRightFrom2006 = @"Copyright © 2006–2017 Autodesk, Inc.";
        public const string CopyRightFrom2007 = @"Copyright © 2007–2017 Autodesk, Inc.";
        public const string CopyRightFrom2008 = @"Copyright © 2008–2017 Autodesk, Inc.";
        public const string CopyRightFrom2009 = @"Copyright © 2009–2017 Autodesk, Inc.";
        public const string CopyRightFrom2010 = @"Copyright © 2010–2017 Autodesk, Inc.";
        public const string CopyRightFrom2011 = @"Copyright © 2011–2017 Autodesk, Inc.";
        public const string CopyRightFrom2012 = @"Copyright © 2012-2017 Autodesk, Inc.";
        public const string CopyRightFrom2013 = @"Copyright © 2013-2017 Autodesk, Inc.";
        public const string CopyRightFrom2014 = @"Copyright © 2014-2017 Autodesk, Inc.";
        public const string CopyRightFrom2015 = @"Copyright © 2015-2017 Autodesk, Inc.";
        public const string CopyRightFrom2016 = @"Copyright © 2016-2017 Autodesk, Inc.";
        /// <summary>
        /// The last notice names a single year instead of a range, because its start and end
        /// coincide.
        /// </summary>
        public const string CopyRightFrom2017 = @"Copyright © 2017 Autodesk, Inc.";
    }
}
