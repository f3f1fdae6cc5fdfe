namespace Earth.COM.CAD
{
    /// <summary>
    /// A point as the CAD program passes it: an array of X, Y and Z.
    /// </summary>
    public struct Point3D
    {
        public double X;
        public double Y;
        public double Z;

        public Point3D(double[] v)
        {
            X = v[0];
            Y = v[1];
            Z = v[2];
        }

        public static explicit operator double[](Point3D p)
        {
            return new double[] { p.X, p.Y, p.Z };
        }
    }
}
