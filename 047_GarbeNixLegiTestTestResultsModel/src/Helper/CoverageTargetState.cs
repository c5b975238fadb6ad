/*
 * Pairs an object path with the test status recorded for it, as handed out by
 * ICoverageTargetStateProvider; a null or empty path throws ArgumentNullException.
 */
using System;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public class CoverageTargetState : ICoverageTargetState
    {
        public CoverageTargetState(String path, TestObjectStatus status)
        {
            if (String.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }
            
            Path = path;
            Status = status;
        }
        
        public String Path { get; private set; }
        
        public TestObjectStatus Status { get; private set; }
    }
}
