/*
 * Velocity implements IAnimation by blending Position with Direction on every Update, weighted by
 * Speed, through Vector's component-wise linear interpolation; while UseRotation is true, Update
 * leaves Position unchanged.
 */
namespace AutoAni
{
    public class Velocity : IAnimation
    {
        public Vector Position;

        public Vector Direction;

        public Vector Rotation;

        public bool UseRotation;

        public float Speed;

        public Velocity() { }

        public void Update()
        {
            if (UseRotation)
                return;

            // Computes Direction + Speed*(Position - Direction): Position (10,0,0), Direction
            // (0,0,0) and Speed 0.25 give (2.5,0,0).
            Position = Position.Lerp(Direction, Speed);
        }
    }

    public struct Vector
    {
        public float X;

        public float Y;

        public float Z;

        public Vector(float X, float Y, float Z)
        {
            this.X = X;
            this.Y = Y;
            this.Z = Z;
        }

        /// <summary>
        /// Value is not clamped: 0 yields Left, 1 yields Right, and other values extrapolate.
        /// </summary>
        public static Vector Lerp(Vector Left, Vector Right, float Value)
        {
            return new Vector(
                 Left.X + Value * (Right.X - Left.X),
                 Left.Y + Value * (Right.Y - Left.Y),
                 Left.Z + Value * (Right.Z - Left.Z));
        }

        public Vector Lerp(Vector Source, float Value)
        {
            return new Vector(
                 Source.X + Value * (this.X - Source.X),
                 Source.Y + Value * (this.Y - Source.Y),
                 Source.Z + Value * (this.Z - Source.Z));
        }
    }
}
