namespace Hcl
{
    /// <summary>
    /// The log measurement categories an HQC file holds: M1 Machine, M2 Operator, M3 Auditor.
    /// </summary>
    internal struct deflogMeasurementCategories
    {
        public bool M1;
        public bool M2;
        public bool M3;
    }
}
