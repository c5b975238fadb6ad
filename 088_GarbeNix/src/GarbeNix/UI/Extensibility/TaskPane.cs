using System;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.UI.Extensibility.Interfaces;

namespace GarbeNix.UI.Extensibility {
   /// <summary>
   /// Provides the default implementation of a Dockable Task Pane.
   /// </summary>
   public class TaskPane : ITaskPane {

      /// <summary>
      /// Initializes a new instance of <see cref="TaskPane"/>
      /// </summary>
      /// <param name="taskPaneControl">The control to display.</param>
      /// <param name="title">The title of the Task Pane tab.</param>
      /// <param name="smallImage">The image to display for the Task Pane tab.</param>
      public TaskPane(Control taskPaneControl, string title, Image smallImage) {
         // The pane takes ownership of the control and the image. Disposing the pane disposes
         // both, so callers must not use either afterwards.
         TaskPaneControl = taskPaneControl;
         Title = title;
         SmallImage = smallImage;
      }


      #region Overrides of Object
      /// <summary>
      /// Releases unmanaged resources and performs other cleanup operations before the
      /// <see cref="TaskPane"/> is reclaimed by garbage collection.
      /// </summary>
      ~TaskPane() {
         Dispose(false);
      }
      #endregion


      #region Implementation of ITaskPane
      /// <summary>
      /// Gets the smallimage to display on the Task Pane tab.
      /// </summary>
      public Image SmallImage { get; private set; }

      /// <summary>
      /// Gets the Control to display in the Task Pane.
      /// </summary>
      public Control TaskPaneControl { get; private set; }

      /// <summary>
      /// Gets the title of the Task Pane tab.
      /// </summary>
      public string Title { get; private set; }
      #endregion


      #region Implementation of IDisposable
      /// <summary>
      /// Facilitates the removal of the current instance of <see cref="TaskPane"/>.
      /// </summary>
      public void Dispose() {
         Dispose(true);
         // The finalizer is suppressed after an explicit Dispose, so cleanup runs only once.
         GC.SuppressFinalize(this);
      }

      /// <summary>
      /// Facilitates the removal of this <see cref="TaskPane"/> if the member 
      /// <paramref name="disposing"/> is set to <c>true</c>.
      /// </summary>
      /// <param name="disposing">If <c>true</c> clean up managed resources.</param>
      protected virtual void Dispose(bool disposing) {
         // Each member is set to null after disposal, so a second Dispose call finds nothing left
         // to release and does nothing.
         if (!disposing) return;
         if (TaskPaneControl != null) {
            TaskPaneControl.Dispose();
            TaskPaneControl = null;
         }

         if (SmallImage != null) {
            SmallImage.Dispose();
            SmallImage = null;
         }
      }
      #endregion
   }
}
