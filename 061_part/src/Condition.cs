/*
 * Comparison operators, each tagged with its operator text, which GetCondition reads back by
 * reflection.
 */
using System;

[Serializable]
public enum Condition
{
    [Condition("=")] Equal,
    [Condition(">")] More,
    [Condition(">=")] MoreOrEqual,
    [Condition("<")] Less,
    [Condition("<=")] LessOrEqual,
    [Condition("<>")] NotEqual,
    [Condition("Like")] Like
};
