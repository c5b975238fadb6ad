/*
 * Contract for running a sample from RunSampleArgs and returning its string result.
 */
namespace GarbeNix.Common.Irony.Parsing.Grammar
{
  public interface ICanRunSample {
    string RunSample(RunSampleArgs args);
  }
}
