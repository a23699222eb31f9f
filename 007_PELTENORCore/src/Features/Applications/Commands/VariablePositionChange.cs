/*
 * Maps a variable's current position From to its new position To.
 */
namespace PELTENOR.Core.Features.Applications.Commands;

public sealed class VariablePositionChange
{
    public int From { get; set; }
    public int To { get; set; }
}
