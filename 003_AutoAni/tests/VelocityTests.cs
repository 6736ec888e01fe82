/*
 * Xunit tests pin down how Velocity moves its Position and how Vector interpolates. Each Velocity
 * test builds its fixture through MakeVelocity and calls Update, either through IAnimation or
 * directly. Without UseRotation, each call lerps Position toward Direction by the fixture's 0.25.
 * The Vector tests fix the endpoints, extrapolation past 1 and the argument order of the instance
 * Lerp.
 */
using Xunit;

namespace AutoAni.Tests
{
    public class VelocityTests
    {
        private static Velocity MakeVelocity(bool useRotation) => new Velocity
        {
            Position = new Vector(0, 0, 0),
            Direction = new Vector(10, 0, 0),
            Speed = 0.25f,
            UseRotation = useRotation,
        };

        [Fact]
        public void UpdateMovesPositionByLerpEachTime()
        {
            IAnimation animation = MakeVelocity(false);
            var velocity = (Velocity)animation;

            animation.Update();
            Assert.Equal(new Vector(0, 0, 0).Lerp(velocity.Direction, 0.25f), velocity.Position);
            // Guards against a Lerp that returns its start unchanged, which would also satisfy the
            // previous assertion.
            Assert.NotEqual(new Vector(0, 0, 0), velocity.Position);

            var first = velocity.Position;
            // The second step must start from the first result, so the movement compounds rather
            // than restarting from the origin.
            animation.Update();
            Assert.Equal(first.Lerp(velocity.Direction, 0.25f), velocity.Position);
        }

        [Fact]
        public void UpdateWithUseRotationLeavesPositionAlone()
        {
            var velocity = MakeVelocity(true);

            velocity.Update();

            Assert.Equal(new Vector(0, 0, 0), velocity.Position);
        }
    }

    public class VectorTests
    {
        private readonly Vector left = new Vector(0, 2, -4);
        private readonly Vector right = new Vector(10, 4, 4);

        [Fact]
        public void StaticLerpGivesTheEndpointsAndExtrapolatesBeyondThem()
        {
            Assert.Equal(left, Vector.Lerp(left, right, 0));
            Assert.Equal(right, Vector.Lerp(left, right, 1));
            // At t = 1.5: x is 0 + 1.5 × 10 = 15, y is 2 + 1.5 × 2 = 5, z is -4 + 1.5 × 8 = 8.
            Assert.Equal(new Vector(15, 5, 8), Vector.Lerp(left, right, 1.5f));
        }

        [Fact]
        public void InstanceLerpTakesTheVectorAsTargetAndTheArgumentAsStart()
        {
            // Start is left (0, 2, -4), target is right; a quarter of the way gives (2.5, 2.5,
            // -2).
            Assert.Equal(new Vector(2.5f, 2.5f, -2), right.Lerp(left, 0.25f));
        }
    }
}
