/*
 * Exposes a list of REST endpoint definitions through a getter-only property.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Models
{
    public interface IRestApiConfiguration
    {
        List<IRestApiEndPoint> EndPoints { get; }
    }
}
