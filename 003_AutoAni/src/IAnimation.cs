namespace AutoAni
{
    /// <summary>
    /// 动画接口，所有的动画组件必须从里派生
    /// </summary>
    public interface IAnimation
    {
        /// <summary>
        /// Takes no time argument, so each implementation keeps its own timing.
        /// </summary>
        void Update();
    }
}
