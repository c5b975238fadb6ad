/*
 * Wraps a System.Drawing Image as a document node with no valid children and an optional repeat
 * key. The node owns the image, so disposing the node disposes the image. Rendering passes the
 * node itself to the renderer before and after its turn.
 */
using System;
using System.Drawing;
using GarbeNix.DocumentGen.Renderers;

namespace GarbeNix.DocumentGen
{
    public class DocumentImage : DocumentObject, IDisposable
    {
        bool _disposed = false;

        public DocumentImage(Image image)
        {
            this.Image = image;
        }

        public DocumentImage(Image image, string repeatKey) : this(image)
        {
            this.RepeatKey = repeatKey;
        }

        /// <summary>
        /// The finalizer passes false, so the Image is left alone, since it is a managed object
        /// that may already be finalized.
        /// </summary>
        ~DocumentImage()
        {
            Dispose(false);
        }

        public Image Image
        {
            get;
            set;
        }

        public override DocumentObjectType ObjectType
        {
            get 
            { 
                return DocumentObjectType.Image;
            }
        }

        public string RepeatKey
        {
            get;
            set;
        }

        public void Dispose()
        {
            Dispose(true);
            // After an explicit dispose the finalizer has nothing left to do, so it is suppressed.
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Returns false for any argument, null included.
        /// </summary>
        public override bool ItemIsAValidChild(DocumentObject document)
        {
            return false;
        }

        /// <summary>
        /// The renderer overload is chosen from the static type DocumentImage, and state is not
        /// used.
        /// </summary>
        internal override void PostRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PostRender(this);
        }

        internal override void PreRender(IRenderer rendererObject, RenderState state)
        {
            rendererObject.PreRender(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // The flag turns repeated Dispose calls into no-ops, so the image is disposed at most
            // once.
            if (!this._disposed)
            {
                if (disposing)
                {
                    this.Image.Dispose();
                }
                this._disposed = true;
            }
        }
    }
}
