namespace GarbeNix.LegiTest.VsExtension.Models
{
  using System;

  using Microsoft.VisualStudio.Shell.Interop;

  using GarbeNix.LegiTest.Contracts.Generation;

  /// <summary>
  /// Container for the generation target and the object to store generated content
  /// </summary>
  public class GeneratorTargetProgress
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="GeneratorTargetProgress"/> class.
    /// </summary>
    /// <param name="generationTarget">The generation target.</param>
    /// <param name="generatorProgress">The generator progress.</param>
    /// <exception cref="ArgumentNullException">
    /// generationTarget or
    /// generatorProgress
    /// </exception>
    public GeneratorTargetProgress(IGenerationTarget generationTarget, IVsGeneratorProgress generatorProgress)
    {
      // Both arguments are required because the pair is only useful together: the target says what
      // to generate and the progress object receives the generated output.
      if (generationTarget == null)
      {
        throw new ArgumentNullException("generationTarget");
      }

      if (generatorProgress == null)
      {
        throw new ArgumentNullException("generatorProgress");
      }

      this.GenerationTarget = generationTarget;
      // Both properties have private setters, so after construction neither is ever null.
      this.GeneratorProgress = generatorProgress;
    }

    /// <summary>
    /// Gets the generation target.
    /// </summary>
    /// <value>
    /// The generation target.
    /// </value>
    public IGenerationTarget GenerationTarget { get; private set; }

    /// <summary>
    /// Gets the generator progress.
    /// </summary>
    /// <value>
    /// The generator progress.
    /// </value>
    public IVsGeneratorProgress GeneratorProgress { get; private set; }
  }
}
