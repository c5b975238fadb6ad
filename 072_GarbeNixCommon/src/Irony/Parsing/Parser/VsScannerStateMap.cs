/*
 * Explicit-layout union that views one 32-bit Value as TerminalIndex (byte 0), TokenSubType (byte
 * 1) and TerminalFlags (bytes 2-3); writing any field changes Value.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;

namespace GarbeNix.Common.Irony.Parsing.Parser
{
  [StructLayout(LayoutKind.Explicit)]
  public struct VsScannerStateMap {
    [FieldOffset(0)]
    public int Value;
    [FieldOffset(0)]
    public byte TerminalIndex;
    [FieldOffset(1)]
    public byte TokenSubType;
    [FieldOffset(2)]
    public short TerminalFlags;
  }

}
