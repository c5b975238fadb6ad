/*
 * Message pairing a project FileSystemObject with a flag telling whether the project deployment
 * model is selected. Both values are set once in the constructor through private setters.
 */
namespace GarbeNix.Common.Messages
{
    using Wrappers;

    public class ProjectDeploymentModelSelectedMessage
    {
        public ProjectDeploymentModelSelectedMessage(FileSystemObject projectFileSystemObject, bool isProjectDeploymentModel)
        {
            this.ProjectFileSystemObject = projectFileSystemObject;
            this.IsProjectDeploymentModel = isProjectDeploymentModel;
        }

        public bool IsProjectDeploymentModel { get; private set; }

        public FileSystemObject ProjectFileSystemObject { get; private set; }
    }
}
