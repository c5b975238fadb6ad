/*
 * Three query kinds with fixed numeric values; both view kinds carry Description display text.
 */
namespace GarbeNix.TaskFactory.Components.Sources.Dynamics {
    public enum DynamicsQueryType {
        Entity = 0,
        [System.ComponentModel.Description("Personal View")]
        PersonalView = 1,
        [System.ComponentModel.Description("System View")]
        SystemView = 2,
    }
}
