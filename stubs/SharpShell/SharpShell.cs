// Stand-in for SharpShell (the .NET library for Windows shell extensions), which no registry here serves.
// Only what 005_FDBThumbnailViewer calls: the COM server association attribute and the thumbnail handler base.
// The Windows shell hands a handler the item's stream (IInitializeWithStream) and asks for a thumbnail of a size
// (IThumbnailProvider); here a host does the same through Initialize and GetThumbnail.
using System;
using System.Drawing;
using System.IO;

namespace SharpShell.Attributes
{
    public enum AssociationType
    {
        FileType
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class COMServerAssociationAttribute : Attribute
    {
        public COMServerAssociationAttribute(AssociationType associationType, params string[] associations)
        {
            AssociationType = associationType;
            Associations = associations;
        }

        public AssociationType AssociationType { get; private set; }
        public string[] Associations { get; private set; }
    }
}

namespace SharpShell.SharpThumbnailHandler
{
    public abstract class SharpThumbnailHandler
    {
        /// <summary>The stream of the item the host asks a thumbnail for.</summary>
        public Stream SelectedItemStream { get; private set; }

        /// <summary>The host hands in the item's stream (as IInitializeWithStream.Initialize).</summary>
        public void Initialize(Stream stream, uint grfMode)
        {
            SelectedItemStream = stream;
        }

        /// <summary>The host asks for a thumbnail cx pixels wide (as IThumbnailProvider.GetThumbnail).</summary>
        public Bitmap GetThumbnail(uint cx)
        {
            return GetThumbnailImage(cx);
        }

        protected abstract Bitmap GetThumbnailImage(uint width);
    }
}
