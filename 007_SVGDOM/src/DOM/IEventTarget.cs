namespace DOM
{
    /// <summary>
    /// Node that events can be sent to; listeners are added by the element classes.
    /// </summary>
    public interface IEventTarget
    {
    }
}
