/*
 * Classifies a triangle's three per-node scalar values against a level and then either splits the
 * triangle at that level or extracts the segment where the level crosses it. Each public operation
 * first calls CalculateTriangleValueRelation, which marks each node as below, equal or above and
 * reads one of 27 Relation codes from a table built once on first use. A switch on that code picks
 * which nodes to keep and which edges to cut. InterpolatePosition places each cut point along its
 * edge by value. ClipBelow and ClipAbove return triangle pieces whose cut points carry the level
 * as their value, and CreateIsoline returns a two-point segment or null. The cached table is the
 * only shared state.
 */
using System;
using System.Collections.Generic;
using System.Collections.Immutable;

namespace Valrefen.Core
{
    /// <summary>
    /// All members are static and the only state is the cached relation table, so the methods need
    /// no setup and can be called in any order. Each call reads only its own triangle and level.
    /// </summary>
    public static class ContourUtilities
    {

        #region Fields

        /// <summary>
        /// Built once on first use through RelationLookup and indexed [a, b, c] by each node's
        /// CompareTo result plus one, so index 0 is below, 1 equal and 2 above the level.
        /// </summary>
        private static Relation[,,] _RelationLookup;

        #endregion

        #region Methods

        /// <summary>
        /// Returns the part of a three-valued triangle whose values are at or above the level;
        /// despite the name, nodes below the level are what gets cut away. Vertex values of new
        /// nodes on a cut edge are set exactly to the level so later clips and isolines see them as
        /// equal.
        /// </summary>
        public static IEnumerable<Polygon3> ClipBelow(Polygon3 triangle, double value)
        {
            // Only the first three entries of Values are read, and they must belong to Nodes[0],
            // Nodes[1] and Nodes[2]. End values are always passed in the pairs A,B for Edge(0),
            // B,C for Edge(1) and C,A for Edge(2), which matches InterpolatePosition's rule that
            // value1 belongs to the edge start.
            var (valueA, valueB, valueC) = (triangle.Values[0], triangle.Values[1], triangle.Values[2]);
            // The relation code decides everything below, and no geometry is computed unless the
            // triangle actually straddles the level.
            var relation = CalculateTriangleValueRelation(value, valueA, valueB, valueC);

            switch (relation)
            {
                // Every node is at or above the level, so the whole triangle is kept unchanged,
                // including the fully flat EEE case.
                case Relation.AAA:
                case Relation.EEE:
                case Relation.EAA:
                case Relation.AEA:
                case Relation.AAE:
                case Relation.EEA:
                case Relation.AEE:
                case Relation.EAE:
                    // The input instance itself is returned inside a new array, not a copy, so the
                    // caller and the result share the same Polygon3.
                    return new[] { triangle };
                // Every node is at or below the level with at least one strictly below, so nothing
                // with area remains above it.
                case Relation.BBB:
                case Relation.EBB:
                case Relation.BEB:
                case Relation.BBE:
                case Relation.EEB:
                case Relation.BEE:
                case Relation.EBE:
                    // An empty list is returned rather than null, so callers can enumerate or
                    // concatenate the result without a check.
                    return new List<Polygon3>();
                #region Two different node relations

                // One node lies on the level and the other two straddle it, so a single cut on the
                // opposite edge splits the triangle into one kept triangle sharing the on-level
                // node.
                case Relation.EBA:
                    // In each single-cut case the cut point takes the slot of the discarded node,
                    // so the kept triangle keeps the input's vertex order. For example, level 3
                    // with A 3, B 2, C 6 gives EBA; the cut lies 0.25 along edge 1 from node 1,
                    // and the piece carries values 3, 3, 6.
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            InterpolatePosition(triangle.Edge(1), value, valueB, valueC),
                            triangle.Nodes[2]
                        }).WithValues(new[]
                        {
                            valueA, value, valueC
                        }),
                    };
                // Node C is below, so the cut on edge 1 replaces node 2 in the third slot and its
                // value becomes the level.
                case Relation.EAB:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            triangle.Nodes[1],
                            InterpolatePosition(triangle.Edge(1), value, valueB, valueC)
                        }).WithValues(new[]
                        {
                            valueA, valueB, value
                        }),
                    };
                // Node A is below, so the cut on edge 2, which runs from C to A by the value order
                // passed, replaces node 0 in the first slot.
                case Relation.BEA:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            InterpolatePosition(triangle.Edge(2), value, valueC, valueA),
                            triangle.Nodes[1],
                            triangle.Nodes[2]
                        }).WithValues(new[]
                        {
                            value, valueB, valueC
                        }),
                    };
                // Node C is below, so the cut on edge 2 takes node 2's slot.
                case Relation.AEB:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            triangle.Nodes[1],
                            InterpolatePosition(triangle.Edge(2), value, valueC, valueA)
                        }).WithValues(new[]
                        {
                            valueA, valueB, value
                        }),
                    };
                // Node A is below, so the cut on edge 0 takes slot 0 and gets the level as its
                // value.
                case Relation.BAE:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            InterpolatePosition(triangle.Edge(0), value, valueA, valueB),
                            triangle.Nodes[1],
                            triangle.Nodes[2]
                        }).WithValues(new[]
                        {
                            value, valueB, valueC
                        }),
                    };
                // Node B is below, so the cut on edge 0 takes slot 1.
                case Relation.ABE:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            InterpolatePosition(triangle.Edge(0), value, valueA, valueB),
                            triangle.Nodes[2]
                        }).WithValues(new[]
                        {
                            valueA, value, valueC
                        }),
                    };

                #endregion
                #region Three different node relations

                // Two nodes above and one below: the kept region is a quadrilateral, emitted as
                // two triangles sharing the cut point p1 and node 2.
                case Relation.ABA:
                    {
                        // Both cut edges touch node B, the only node below. For example, values 4,
                        // 0, 4 at level 2 place p1 and p2 halfway along edges 0 and 1, and the two
                        // pieces carry values 4, 2, 4 and 2, 2, 4.
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                triangle.Nodes[0],
                                p1,
                                triangle.Nodes[2]
                            }).WithValues(new[]
                            {
                                valueA, value, valueC
                            }),
                            new Polygon3(new[]
                            {
                                p1,
                                p2,
                                triangle.Nodes[2]
                            }).WithValues(new[]
                            {
                                value, value, valueC
                            })
                        };
                    }
                // Only node B is above, so the kept piece is the single corner triangle at B
                // bounded by the two cut points.
                case Relation.BAB:
                    {
                        // For example, values 0, 4, 0 at level 1 put p1 0.25 along edge 0 from
                        // node 0 and p2 0.75 along edge 1 from node 1, since (1 − 4) / (0 − 4) is
                        // 0.75. The piece carries values 1, 4, 1.
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[1],
                                p2,
                            }).WithValues(new[]
                            {
                                value, valueB, value
                            })
                        };
                    }
                // A and B above, C below; the quadrilateral is split along p1 to node 0 into two
                // triangles.
                case Relation.AAB:
                    {
                        // Both cut edges touch node C, the only node below. The first piece keeps
                        // the full edge from node 0 to node 1, and the second fills the strip
                        // between p1, p2 and node 0.
                        var p1 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                triangle.Nodes[0],
                                triangle.Nodes[1],
                                p1
                            }).WithValues(new[]
                            {
                                valueA, valueB, value
                            }),
                            new Polygon3(new[]
                            {
                                p1,
                                p2,
                                triangle.Nodes[0]
                            }).WithValues(new[]
                            {
                                value, value, valueA
                            })
                        };
                    }
                // Only node C is above, so the kept piece is the corner triangle at node 2 between
                // the cuts on edges 1 and 2, with the level as the value at both cut points.
                case Relation.BBA:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[2],
                                p2,
                            }).WithValues(new[]
                            {
                                value, valueC, value
                            })
                        };
                    }
                // B and C above; the kept quadrilateral is split along p1 to node 2.
                case Relation.BAA:
                    {
                        // Both cut edges touch node A, the only node below. The second piece
                        // reuses p1 and node 2 from the first, so the two pieces share that
                        // diagonal exactly.
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[1],
                                triangle.Nodes[2]
                            }).WithValues(new[]
                            {
                                value, valueB, valueC
                            }),
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[2],
                                p2
                            }).WithValues(new[]
                            {
                                value, valueC, value
                            })
                        };
                    }
                // Only node A is above, so the kept piece is the corner triangle at node 0 between
                // the cuts on edges 0 and 2.
                case Relation.ABB:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                triangle.Nodes[0],
                                p1,
                                p2
                            }).WithValues(new[]
                            {
                                valueA, value, value
                            })
                        };
                    }

                #endregion

                // None is never produced by the lookup, which fills all 27 cells, so this only
                // guards against unexpected enum values such as a NaN comparison result.
                case Relation.None:
                default:
                    return new List<Polygon3>();
            }
        }

        /// <summary>
        /// Mirror of ClipBelow: keeps the part whose values are at or below the level. Each case
        /// returns what ClipBelow discards, so the two results together tile the original triangle.
        /// </summary>
        public static IEnumerable<Polygon3> ClipAbove(Polygon3 triangle, double value)
        {
            // The values are read and classified exactly as ClipBelow does, so both methods agree
            // on which case applies for a given triangle and level.
            var (valueA, valueB, valueC) = (triangle.Values[0], triangle.Values[1], triangle.Values[2]);
            var relation = CalculateTriangleValueRelation(value, valueA, valueB, valueC);

            switch (relation)
            {
                case Relation.AAA:
                case Relation.EEE:
                case Relation.EAA:
                case Relation.AEA:
                case Relation.AAE:
                case Relation.EEA:
                case Relation.AEE:
                case Relation.EAE:
                    // Nothing lies strictly below the level, so no area is returned; the flat EEE
                    // triangle is assigned only to ClipBelow to avoid duplicating it.
                    return new List<Polygon3>();
                // Nothing lies above the level, so the input instance itself is returned inside a
                // new array. This includes triangles with one or two nodes exactly on the level.
                case Relation.BBB:
                case Relation.EBB:
                case Relation.BEB:
                case Relation.BBE:
                case Relation.EEB:
                case Relation.BEE:
                case Relation.EBE:
                    return new[] { triangle };
                #region Two different node relations

                // Each single-cut case here builds the complement of ClipBelow's piece from the
                // same on-level node and the same cut point, with the cut point in the slot of the
                // node that lies above. For EBA node C is above, so the cut on edge 1 replaces
                // node 2.
                case Relation.EBA:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            triangle.Nodes[1],
                            InterpolatePosition(triangle.Edge(1), value, valueB, valueC),
                        }).WithValues(new[]
                        {
                            valueA, valueB, value
                        }),
                    };
                // Node B is above, so the cut on edge 1 takes slot 1.
                case Relation.EAB:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            InterpolatePosition(triangle.Edge(1), value, valueB, valueC),
                            triangle.Nodes[2],
                        }).WithValues(new[]
                        {
                            valueA, value, valueC
                        }),
                    };
                // Node C is above, so the cut on edge 2 takes slot 2.
                case Relation.BEA:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            triangle.Nodes[1],
                            InterpolatePosition(triangle.Edge(2), value, valueC, valueA),
                        }).WithValues(new[]
                        {
                            valueA, valueB, value
                        }),
                    };
                // Node A is above, so the cut on edge 2 takes slot 0.
                case Relation.AEB:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            InterpolatePosition(triangle.Edge(2), value, valueC, valueA),
                            triangle.Nodes[1],
                            triangle.Nodes[2],
                        }).WithValues(new[]
                        {
                            value, valueB, valueC
                        }),
                    };
                // Node B is above, so the cut on edge 0 takes slot 1.
                case Relation.BAE:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            triangle.Nodes[0],
                            InterpolatePosition(triangle.Edge(0), value, valueA, valueB),
                            triangle.Nodes[2],
                        }).WithValues(new[]
                        {
                            valueA, value, valueC
                        }),
                    };
                // Node A is above, so the cut on edge 0 takes slot 0.
                case Relation.ABE:
                    return new[]
                    {
                        new Polygon3(new[]
                        {
                            InterpolatePosition(triangle.Edge(0), value, valueA, valueB),
                            triangle.Nodes[1],
                            triangle.Nodes[2]
                        }).WithValues(new[]
                        {
                            value, valueB, valueC
                        }),
                    };

                #endregion
                #region Three different node relations

                // Only node B is below, so the kept piece is the corner triangle at node 1. p1 and
                // p2 are computed with the same arguments as in ClipBelow's ABA case, so the cut
                // points match across the two results.
                case Relation.ABA:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[1],
                                p2,
                            }).WithValues(new[]
                            {
                                value, valueB, value
                            })
                        };
                    }
                // Nodes A and C are below. The kept quadrilateral is emitted as two triangles
                // sharing p1 and node 2, the same split ClipBelow uses for ABA.
                case Relation.BAB:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                triangle.Nodes[0],
                                p1,
                                triangle.Nodes[2]
                            }).WithValues(new[]
                            {
                                valueA, value, valueC
                            }),
                            new Polygon3(new[]
                            {
                                p1,
                                p2,
                                triangle.Nodes[2]
                            }).WithValues(new[]
                            {
                                value, value, valueC
                            })
                        };
                    }
                // Only node C is below, which gives the corner triangle at node 2 between the cuts
                // on edges 1 and 2.
                case Relation.AAB:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[2],
                                p2,
                            }).WithValues(new[]
                            {
                                value, valueC, value
                            })
                        };
                    }
                // Nodes A and B are below. The quadrilateral is split along p1 to node 0, as in
                // ClipBelow's AAB case.
                case Relation.BBA:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(1), value, valueB, valueC);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                triangle.Nodes[0],
                                triangle.Nodes[1],
                                p1
                            }).WithValues(new[]
                            {
                                valueA, valueB, value
                            }),
                            new Polygon3(new[]
                            {
                                p1,
                                p2,
                                triangle.Nodes[0]
                            }).WithValues(new[]
                            {
                                value, value, valueA
                            })
                        };
                    }
                // Only node A is below, which gives the corner triangle at node 0 between the cuts
                // on edges 0 and 2.
                case Relation.BAA:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                triangle.Nodes[0],
                                p1,
                                p2
                            }).WithValues(new[]
                            {
                                valueA, value, value
                            })
                        };
                    }
                // Nodes B and C are below. The quadrilateral is split along p1 to node 2, with the
                // second piece reusing p1 and node 2.
                case Relation.ABB:
                    {
                        var p1 = InterpolatePosition(triangle.Edge(0), value, valueA, valueB);
                        var p2 = InterpolatePosition(triangle.Edge(2), value, valueC, valueA);
                        return new[]
                        {
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[1],
                                triangle.Nodes[2]
                            }).WithValues(new[]
                            {
                                value, valueB, valueC
                            }),
                            new Polygon3(new[]
                            {
                                p1,
                                triangle.Nodes[2],
                                p2
                            }).WithValues(new[]
                            {
                                value, valueC, value
                            })
                        };
                    }

                #endregion

                // As in ClipBelow, these codes give an empty list rather than null.
                case Relation.None:
                default:
                    return new List<Polygon3>();
            }
        }

        /// <summary>
        /// Returns the segment where the level crosses the triangle, or null when it does not cross
        /// in a line. Results hold two points and are not joined into longer lines here.
        /// </summary>
        public static LineString3 CreateIsoline(Polygon3 triangle, double value)
        {
            // Only the first three values are read, in node order, and paired with edges exactly
            // as in the clip methods.
            var valueA = triangle.Values[0];
            var valueB = triangle.Values[1];
            var valueC = triangle.Values[2];

            var relation = CalculateTriangleValueRelation(value, valueA, valueB, valueC);

            // Every case returns either null or a LineString3 of exactly two points.
            switch (relation)
            {
                // Single-node touches and the fully flat EEE case give null.
                case Relation.BBB:
                case Relation.AAA:
                case Relation.EEE:
                case Relation.EAA:
                case Relation.EBB:
                case Relation.AEA:
                case Relation.BEB:
                case Relation.AAE:
                case Relation.BBE:
                    // Callers must check for null, because no empty LineString3 is ever returned.
                    return null;
                // One node lies on the level and the other two straddle it, so the line runs from
                // that node to the crossing on the opposite edge.
                case Relation.EAB:
                // Each pair of mirrored codes shares one branch because the crossing is the same
                // whichever side is above. The point order is fixed by node index, so the
                // direction of the segment says nothing about which side is higher.
                case Relation.EBA:
                    return new LineString3(new[]
                    {
                        triangle.Nodes[0],
                        ContourUtilities.InterpolatePosition(triangle.Edge(1), value, valueB, valueC)
                    });
                // Node B is on the level, so the crossing lies on edge 2 between C and A.
                case Relation.AEB:
                case Relation.BEA:
                    return new LineString3(new[]
                    {
                        triangle.Nodes[1],
                        ContourUtilities.InterpolatePosition(triangle.Edge(2), value, valueC, valueA)
                    });
                // Node C is on the level, so the crossing lies on edge 0 between A and B.
                case Relation.ABE:
                case Relation.BAE:
                    return new LineString3(new[]
                    {
                        triangle.Nodes[2],
                        ContourUtilities.InterpolatePosition(triangle.Edge(0), value, valueA, valueB)
                    });
                // Two nodes lie exactly on the level and the third is off it, so the isoline is
                // the shared edge itself.
                case Relation.EEA:
                // The edge between nodes 0 and 1 is returned as the two original nodes without
                // interpolation, so its end points are exact.
                case Relation.EEB:
                    return new LineString3(new[]
                    {
                        triangle.Nodes[0],
                        triangle.Nodes[1]
                    });
                // Nodes B and C on the level give the edge from node 1 to node 2.
                case Relation.AEE:
                case Relation.BEE:
                    return new LineString3(new[]
                    {
                        triangle.Nodes[1],
                        triangle.Nodes[2]
                    });
                // Nodes C and A on the level give the edge from node 2 back to node 0.
                case Relation.EAE:
                case Relation.EBE:
                    return new LineString3(new[]
                    {
                        triangle.Nodes[2],
                        triangle.Nodes[0]
                    });
                // Node B is on the opposite side from A and C, so the crossing line joins points
                // on the two edges touching B.
                case Relation.BAB:
                // For example, values 4, 0, 4 at level 2 give the midpoints of edges 0 and 1.
                // These points equal the cut points from ClipBelow and ClipAbove for the same
                // inputs, since the arguments are identical.
                case Relation.ABA:
                    return new LineString3(new[]
                    {
                        ContourUtilities.InterpolatePosition(triangle.Edge(0), value, valueA, valueB),
                        ContourUtilities.InterpolatePosition(triangle.Edge(1), value, valueB, valueC)
                    });
                // Node C alone is on its side, so the crossings lie on edges 1 and 2.
                case Relation.BBA:
                case Relation.AAB:
                    return new LineString3(new[]
                    {
                        ContourUtilities.InterpolatePosition(triangle.Edge(1), value, valueB, valueC),
                        ContourUtilities.InterpolatePosition(triangle.Edge(2), value, valueC, valueA)
                    });
                // Node A alone is on its side, so the crossings lie on edges 2 and 0, listed in
                // that order.
                case Relation.ABB:
                case Relation.BAA:
                    return new LineString3(new[]
                    {
                        ContourUtilities.InterpolatePosition(triangle.Edge(2), value, valueC, valueA),
                        ContourUtilities.InterpolatePosition(triangle.Edge(0), value, valueA, valueB)
                    });
                // These codes give null, like the non-crossing cases.
                case Relation.None:
                default:
                    return null;
            }
        }

        /// <summary>
        /// Public so callers can classify a triangle once and branch on the code themselves. Each
        /// index lands in 0..2, so the result is one of the 27 codes that fill the table.
        /// </summary>
        public static Relation CalculateTriangleValueRelation(double value, double valueA, double valueB, double valueC)
        {
            // CompareTo returns -1, 0 or 1 for ordinary doubles, mapped here to indices 0..2.
            // Comparison is exact, so values that differ only by rounding count as above or below,
            // not equal.
            var aIndex = valueA.CompareTo(value) + 1;
            // Double.CompareTo treats NaN as less than every number and equal to NaN. A NaN vertex
            // value is therefore classed below a numeric level, and a NaN level puts every numeric
            // vertex above it.
            var bIndex = valueB.CompareTo(value) + 1;
            var cIndex = valueC.CompareTo(value) + 1;
             
            // The table is indexed in node order A, B, C. After the first call this is a plain
            // array read with no allocation.
            return RelationLookup[aIndex, bIndex, cIndex];
        }

        /// <summary>
        /// Finds the point on edge where the linearly varying value equals value; value1 is the
        /// value at the edge start. For value1 2, value2 6 and value 3, the parameter is 0.25 of
        /// the way along.
        /// </summary>
        public static Vector3 InterpolatePosition(LineSegment3 edge, double value, double value1, double value2)
        {
            // Every caller in this class passes an edge whose two end values lie strictly on
            // opposite sides of value. So value1 and value2 differ and, under the linear rule
            // described above, the parameter falls strictly between 0 and 1.
            var param = ValrefenMath.InterpolateLinear(value, value1, value2);
            var p3D = edge.EvaluateParameter(param);
            return p3D;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Lazy initialisation is not synchronised; concurrent first calls may each build a table,
        /// which is harmless because all copies are identical.
        /// </summary>
        private static Relation[,,] RelationLookup => _RelationLookup ?? (_RelationLookup = CreateRelationLookup());

        #endregion

        /// <summary>
        /// Called only through RelationLookup, which caches the result in _RelationLookup. All 27
        /// cells hold distinct codes, None appears in none of them, and nothing in this class
        /// writes to the array after it is built here.
        /// </summary>
        private static Relation[,,] CreateRelationLookup()
        {
            // First index is node A, second B, third C, each 0 below, 1 equal, 2 above; letters in
            // each name follow the same order.
            return new[,,]
            {
                {
                    { Relation.BBB, Relation.BBE, Relation.BBA },
                    { Relation.BEB, Relation.BEE, Relation.BEA },
                    { Relation.BAB, Relation.BAE, Relation.BAA },
                },
                {
                    { Relation.EBB, Relation.EBE, Relation.EBA },
                    { Relation.EEB, Relation.EEE, Relation.EEA },
                    { Relation.EAB, Relation.EAE, Relation.EAA },
                },
                {
                    { Relation.ABB, Relation.ABE, Relation.ABA },
                    { Relation.AEB, Relation.AEE, Relation.AEA },
                    { Relation.AAB, Relation.AAE, Relation.AAA },
                }
            };
        }

        #region Classes

        /// <summary>
        /// Each name gives nodes A, B and C in order, with B for below, E for equal and A for
        /// above, so ABE means node A above, node B below and node C equal. The declaration order
        /// differs from the table order, so a member's numeric value says nothing about its table
        /// cell.
        /// </summary>
        public enum Relation
        {
            /// <summary>
            /// As the first member None has value 0, so a default or unassigned Relation is None.
            /// </summary>
            None,
            BBB,
            AAA,
            /// <summary>
            /// All three nodes are on the level: ClipBelow keeps the triangle, ClipAbove drops it
            /// and CreateIsoline returns null.
            /// </summary>
            EEE,
            EAA,
            EBB,
            /// <summary>
            /// Node A is on the level, B above and C below, which is one of six codes where a
            /// single cut on the edge opposite the on-level node splits the triangle.
            /// </summary>
            EAB,
            EBA,
            AEA,
            BEB,
            AEB,
            BEA,
            AAE,
            BBE,
            ABE,
            BAE,
            /// <summary>
            /// Two nodes are on the level with the third above, so CreateIsoline returns the edge
            /// between the two on-level nodes.
            /// </summary>
            EEA,
            EEB,
            AEE,
            BEE,
            EAE,
            EBE,
            /// <summary>
            /// Only node B is above, so in every method the two cut points lie on edges 0 and 1.
            /// </summary>
            BAB,
            ABA,
            BBA,
            AAB,
            ABB,
            /// <summary>
            /// Node A is below while B and C are above, so the cut points lie on edges 0 and 2.
            /// </summary>
            BAA
        }

        #endregion
    }
}
