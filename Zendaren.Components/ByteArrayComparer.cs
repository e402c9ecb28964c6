namespace Zendaren.Components {
    /// <summary>Compares two byte arrays element by element (used by Dranoto.TMServer's User.Equals for passwords and salts).</summary>
    public class ByteArrayComparer {
        /// <summary>True when both are null, or both have the same length and the same bytes.</summary>
        public bool AreEqual(byte[] first, byte[] second) {
            if (first == null || second == null) return first == second;
            if (first.Length != second.Length) return false;
            for (int i = 0; i < first.Length; i++) {
                if (first[i] != second[i]) return false;
            }
            return true;
        }
    }
}
