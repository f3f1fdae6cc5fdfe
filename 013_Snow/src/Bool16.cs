namespace Snow {
  public struct Bool16 {
    private ushort mValue;
    public bool this[int i] {
      get {
        // Index i selects bit i, so 0 through 15 address real flags; for 16 through 31 the bit
        // lies outside the ushort, so get returns false and set changes nothing.
        return GetValue(1 << i);
      }
      set {
        SetValue(1 << i, value);
      }
    }
    private bool GetValue(int v) {
      return (v & mValue) == v;
    }
    private void SetValue(int v, bool value) {
      if (value) {
        mValue |= (ushort)v;
      } else {
        mValue &= (ushort)~v;
      }
    }
    /// <summary>
    /// Only the low 16 bits are kept: 0x10003 becomes 3, setting flags 0 and 1.
    /// </summary>
    public static implicit operator Bool16(int v) {
      return new Bool16() { mValue = (ushort)v };
    }
    public static implicit operator Bool16(uint v) {
      return new Bool16() { mValue = (ushort)v };
    }
  }
}
