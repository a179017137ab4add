/*
 * Keeps one shared, reference-counted list of drawing resources, addressed by short indexes:
 * corner clip regions, corner template bitmaps and antialiased triangle bitmaps. Callers make a
 * request through RegionAddRef, BitmapAddRef or TriangleAddRef. The private AddRef returns the
 * index of an equal item of the same type with its count raised, or stores the new item in the
 * first empty slot or at the end. Slot 0 holds a placeholder, so 0 can stand for no item. Callers
 * read items with Get, check them against current settings with the IsValid methods, and release
 * them with DelRef, which frees an item when its count reaches zero.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Resources;
using Renvaren.Drawing;
using System.IO;

namespace Renvaren.UIElements
{
    namespace Internals
    {
        /// <summary>
        /// m_type is compared before Equal is called, so each override can cast its argument to its
        /// own type. m_refCount counts the holders of this slot.
        /// </summary>
        class BaseCaheItem
        {
            internal CacheItemType m_type;
            internal int m_refCount = 0;

            /// <summary>
            /// The base item owns nothing to release, so only the count is cleared.
            /// </summary>
            public virtual void Free()
            {
                m_refCount = 0;
            }

            public virtual bool Equal(BaseCaheItem item)
            {
                return false;
            }
        }

        /// <summary>
        /// Cuts rounded corners out of rectangles, using one set of four corner regions per radius.
        /// </summary>
        class RoundRegion : BaseCaheItem
        {
            public RoundRegion(int roundRadius)
            {
                this.m_type = CacheItemType.CornerRegion;
                this.m_roundRadius = roundRadius;
            }

            public int RoundRadius { get { return m_roundRadius; } }
            public override void Free() 
            {
                if (m_regions != null)
                {
                    for (int i = 0; i < 4; i++)
                    {
                        if(m_regions[i] != null)
                            m_regions[i].Dispose();
                    }
                    m_regions = null;
                }
            }

            public override bool Equal(BaseCaheItem item)
            {
                return this.m_roundRadius == ((RoundRegion)item).m_roundRadius;
            }

            /// <summary>
            /// Returns a region for the rectangle with each chosen corner removed, or null for
            /// None. The four template regions are computed once and kept, indexed by
            /// RegionQuadrant. Right and bottom corners are placed radius pixels in from the edge;
            /// for example, rectangle 0,0,100,50 with radius 8 puts the bottom-right template at
            /// 92,42.
            /// </summary>
            public Region Calculate(Rectangle r, RoundedCornerStyles corners)
            {
                if (corners != RoundedCornerStyles.None)
                {
                    Region fillRegion = new Region(r);

                    if (m_regions == null)
                        m_regions = CircleDraw.CalculateClipRegions(m_roundRadius);

                    if ((corners & RoundedCornerStyles.TopLeft) == RoundedCornerStyles.TopLeft)
                        Calculate(fillRegion, r.Left, r.Top, RegionQuadrant.LeftTop);

                    if ((corners & RoundedCornerStyles.TopRight) == RoundedCornerStyles.TopRight)
                        Calculate(fillRegion, r.Right - m_roundRadius, r.Top, RegionQuadrant.RightTop);

                    if ((corners & RoundedCornerStyles.BottomRight) == RoundedCornerStyles.BottomRight)
                        Calculate(fillRegion, r.Right - m_roundRadius, r.Bottom - m_roundRadius, RegionQuadrant.RightBottom);

                    if ((corners & RoundedCornerStyles.BottomLeft) == RoundedCornerStyles.BottomLeft)
                        Calculate(fillRegion, r.Left, r.Bottom - m_roundRadius, RegionQuadrant.LeftBottom);

                    return fillRegion;
                }
                return null;
            }

            /// <summary>
            /// The template is moved into place, subtracted and moved back, because the same Region
            /// objects serve every later call and must stay at the origin.
            /// </summary>
            private void Calculate(Region finalRegion, int posX, int posY, RegionQuadrant quadrant)
            {
                Region r = m_regions[(int)quadrant];
                r.Translate(posX, posY);
                finalRegion.Exclude(r);
                r.Translate(-posX, -posY);
            }

            /// <summary>
            /// Null until the first Calculate with a corner, and null again after Free.
            /// </summary>
            private Region[] m_regions;
            protected int m_roundRadius;
        }

        /// <summary>
        /// A triangle bitmap keyed by size (the base length) and fill color, with the type choosing
        /// the direction.
        /// </summary>
        class BitmapItem : BaseCaheItem
        {
            public BitmapItem()
            {
                this.m_type = CacheItemType.Bitmap;
            }

            public BitmapItem(int width, Color backC)
            {
                this.m_size = width;
                this.m_backColor = backC;
                this.m_type = CacheItemType.Bitmap;
            }

            public BitmapItem(int width, Color backC, CacheItemType type)
            {
                this.m_size = width;
                this.m_backColor = backC;
                this.m_type = type;
            }

            public override void Free()
            {
                if (m_bmp != null) {
                    m_bmp.Dispose();
                    m_bmp = null;
                }
            }

            public override bool Equal(BaseCaheItem item)
            {
                // A size of 0 never matches, so default-constructed items are never shared.
                return m_size > 0 && m_size == ((BitmapItem)item).m_size && m_backColor == ((BitmapItem)item).m_backColor;
            }
            public bool Equal(int size, Color backC)
            {
                return m_size > 0 && m_size == size && backC == m_backColor;
            }

            /// <summary>
            /// Built on the first read when size exceeds 1; if BitmapEx.Create returns null, null
            /// is returned and the next read tries again. Each row is one pixel narrower at both
            /// ends than the one before. Interior pixels get the fill color, the two end pixels get
            /// it at partial alpha, and the rest are fully transparent.
            /// </summary>
            public unsafe Bitmap TriangleBmp
            {
                get
                {
                    if (m_bmp == null && m_size > 1)
                    {
                        uint backArgb = (uint)m_backColor.ToArgb();
                        if (m_type == CacheItemType.TriangleLeft || m_type == CacheItemType.TriangleRight)
                        {
                            int width = m_size;
                            int height = width / 2;
                            m_bmp = BitmapEx.Create(height, width, PixelFormatEx.SupportsAlpha);
                            if (m_bmp == null) return null;

                            System.Drawing.Imaging.BitmapData bd = m_bmp.LockBits(new Rectangle(0, 0, height, width), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                            uint* pData = (uint*)(void*)bd.Scan0;
                            int stride = bd.Stride / 4;
                            // Integer division: width over twice width/2 is 1 for every size above
                            // 1, so each row starts one pixel further in.
                            double incLine = width / (2 * height);
                            
                            int incX = 1;
                            if (m_type == CacheItemType.TriangleLeft)
                            {
                                pData += height - 1;
                                incX = -1;
                            }
                            // The bitmap is height wide and width tall, and each y is a column
                            // written downward through x times stride. Right starts at the left
                            // column and Left starts at the right column and steps left, so the
                            // widest column forms the base.
                            for (int y = 0; y < height; y++)
                            {
                                double v = (y + 0.5) * incLine;
                                int x1 = (int)v;
                                // Example with size 10: v is y plus 0.5, so x1 is y and the end
                                // alpha is 255 minus 127, which is 128. Row 0 is pixel 0 at alpha
                                // 128, pixels 1 to 8 filled, and pixel 9 at alpha 128. Row 4 is
                                // just pixels 4 and 5 at alpha 128.
                                uint uni = 255 - (uint)((v % 1) * 255);
                                uint* p = pData + y * incX;
                                int x = 0;
                                for (; x < x1; x++)
                                    p[x*stride] = 0;
                                uint uniArgb = ((uni << 24) & 0xFF000000) | (backArgb & 0xFFFFFF);
                                p[x++ * stride] = uniArgb;
                                for (; x < width - x1 - 1; x++)
                                    p[x * stride] = backArgb;
                                p[x++ * stride] = uniArgb;
                                for(; x < width; x++)
                                    p[x*stride] = 0;
                            }
                            m_bmp.UnlockBits(bd);
                        }
                        else
                        {
                            int width = m_size;
                            int height = width / 2;
                            m_bmp = BitmapEx.Create(width, height, PixelFormatEx.SupportsAlpha);
                            if (m_bmp == null) return null;
                            System.Drawing.Imaging.BitmapData bd = m_bmp.LockBits(new Rectangle(0, 0, width, height), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
                            uint* pData = (uint*)(void*)bd.Scan0;
                            int stride = bd.Stride / 4;
                            double incLine = width / (2 * height);

                            // Up starts at the last row and walks upward, so the widest row lands
                            // at the bottom; every other type keeps it at the top.
                            if (m_type == CacheItemType.TriangleUp)
                            {
                                pData += stride * (height - 1);
                                stride *= -1;
                            }
                            for (int y = 0; y < height; y++)
                            {
                                double v = (y + 0.5) * incLine;
                                int x1 = (int)v;
                                uint uni = 255 - (uint)((v % 1) * 255);
                                uint* p = pData;
                                int x = 0;
                                for (; x < x1; x++)
                                    p[x] = 0;
                                uint uniArgb = ((uni << 24) & 0xFF000000) | (backArgb & 0xFFFFFF);
                                p[x++] = uniArgb;
                                for (; x < width - x1 - 1; x++)
                                    p[x] = backArgb;
                                p[x++] = uniArgb;
                                for (; x < width; x++)
                                    p[x] = 0;
                                pData += stride;
                            }
                            m_bmp.UnlockBits(bd);
                        }
                    }
                    return m_bmp;
                }
            }

            protected Bitmap m_bmp;
            protected Color m_backColor;
            protected int m_size;
        }

        /// <summary>
        /// A corner template bitmap keyed by radius, border width, border color and fill color.
        /// </summary>
        class CornerBitmapItem : BitmapItem
        {
            public CornerBitmapItem(int roundRadius, int borderW, Color borderC, Color backC)
            {
                this.m_type = CacheItemType.CornerBitmap;
                this.m_borderColor = borderC;
                // Transparent is stored as Empty and the border width is clamped to the radius, so
                // equivalent requests compare equal.
                this.m_backColor = backC == Color.Transparent ? Color.Empty : backC;
                this.m_borderWidth = borderW > roundRadius ? roundRadius : borderW;
                this.m_roundRadius = roundRadius;
            }

            public int RoundRadius { get { return m_roundRadius; } }

            public override bool Equal(BaseCaheItem item)
            {
                // The size test fails only if m_size was set, which this class never does, so
                // matching rests on the fields below. A differing border width rejects the match
                // only when the other item's width is below the radius.
                if (m_size > 0 || !(item is CornerBitmapItem)) return false;
                if (m_roundRadius != ((CornerBitmapItem)item).m_roundRadius) return false;
                if (m_borderWidth != ((CornerBitmapItem)item).m_borderWidth && m_roundRadius > ((CornerBitmapItem)item).m_borderWidth) return false;
                if (m_borderColor != ((CornerBitmapItem)item).m_borderColor) return false;
                return m_backColor == ((CornerBitmapItem)item).m_backColor;
            }
            public bool Equal(int roundRadius, int borderW, Color borderC, Color backC)
            {
                // Widths at or above the radius all match, because the stored width was clamped.
                // Example: radius 4, stored width 4 from a request of 6, and a query of 6 passes.
                // The caller must pass a back color already mapped from Transparent to Empty.
                if (m_roundRadius != roundRadius) return false;
                if (borderW != this.m_borderWidth && borderW < m_roundRadius)return false; 
                if (borderC != this.m_borderColor) return false;
                return backC == this.m_backColor;
            }

            /// <summary>
            /// Created on the first read by CircleDraw.CreateCornerTemplateBmp and kept until Free.
            /// </summary>
            public Bitmap CornerBmp
            {
                get
                {
                    if (m_bmp == null)
                        m_bmp = Renvaren.Drawing.CircleDraw.CreateCornerTemplateBmp(m_roundRadius, m_backColor, m_borderColor, m_borderWidth);
                    return m_bmp;
                }
            }

            private Color m_borderColor;
            private int m_borderWidth;

            protected int m_roundRadius;
        }

        /// <summary>
        /// The list itself is the cache; the single static instance m_cache serves every caller.
        /// </summary>
        class RoundCornerCache : List<BaseCaheItem>, IDisposable
        {
            public RoundCornerCache()
            {
                // The placeholder in slot 0 means index 0 is never handed out for a real item.
                // AddRef starts its search at 1, and the trimming in DelRef stops before slot 0.
                Add(new BaseCaheItem());
            }

            /// <summary>
            /// Frees every item, the placeholder included, and nulls its slot; the slots themselves
            /// stay in the list.
            /// </summary>
            public void Dispose()
            {
                for (int i = 0; i < Count; i++)
                {
                    BaseCaheItem item = this[i];
                    if (item != null)
                    {
                        item.Free();
                        this[i] = null;
                    }
                }
            }

            public static short RegionAddRef(int round)
            {
                return m_cache.AddRef(new RoundRegion(round));
            }

            /// <summary>
            /// Adds a holder to an item already in the list; an out-of-range index counts nothing
            /// and returns 0.
            /// </summary>
            public static short AddRef(short iIndex)
            {
                if (iIndex >= 0 && iIndex < m_cache.Count)
                {
                    m_cache[iIndex].m_refCount++;
                    return iIndex;
                }
                return 0;
            }

            /// <summary>
            /// Transparent is mapped to Empty here and in IsValidTriangle, so both look up the same
            /// entry.
            /// </summary>
            public static short TriangleAddRef(int width, Color backColor, CacheItemType type)
            {
                if (backColor == Color.Transparent)
                    backColor = Color.Empty;
                return m_cache.AddRef(new BitmapItem(width, backColor, type));
            }

            public static short BitmapAddRef(int round, int thickness, Color border, Color backColor)
            {
                if (backColor == Color.Transparent)
                    backColor = Color.Empty;
                return m_cache.AddRef(new CornerBitmapItem(round, thickness, border, backColor));
            }

            /// <summary>
            /// No range check: an out-of-range index throws, and a released slot returns null.
            /// </summary>
            public static BaseCaheItem Get(short index)
            {
                return m_cache[index];
            }

            /// <summary>
            /// Index 0 and out-of-range indexes are ignored. When the count reaches 0, the item's
            /// resources are freed, its slot is set to null for reuse, and trailing null slots are
            /// removed. The caller's index is always set to 0, so the same variable cannot release
            /// twice.
            /// </summary>
            public static void DelRef(ref short index)
            {
                if (index > 0 && index < m_cache.Count)
                {
                    BaseCaheItem item = m_cache[index];
                    if (item != null)
                    {
                        item.m_refCount--;
                        if (item.m_refCount <= 0)
                        {
                            item.Free();
                            m_cache[index] = null;
                            for (int i = m_cache.Count - 1; i > 0 && m_cache[i] == null; i--)
                                m_cache.RemoveAt(i);
                        }
                    }
                }
                index = 0;
            }

            /// <summary>
            /// Equal items share one slot: the first match after slot 0 has its count raised.
            /// Otherwise the new item, counted once, goes into the lowest null slot found during
            /// the same pass, or at the end.
            /// </summary>
            private short AddRef(BaseCaheItem item)
            {
                int freeIndex = -1;
                for (int i = 1; i < Count; i++)
                {
                    BaseCaheItem cached = this[i];
                    if (cached != null)
                    {
                        if (cached.m_type == item.m_type && cached.Equal(item))
                        {
                            cached.m_refCount++;
                            return (short)i;
                        }
                    }
                    else if (freeIndex < 0)
                        freeIndex = i;
                }
                item.m_refCount++;
                if (freeIndex < 0)
                {
                    Add(item);
                    return (short)(Count - 1);
                }
                this[freeIndex] = item;
                return (short)freeIndex;
            }

            /// <summary>
            /// True only for a live region item (never the placeholder) with the given radius.
            /// </summary>
            public static bool IsValidRegion(short iIndex, int round)
            {
                if (iIndex > 0 && iIndex < m_cache.Count)
                {
                    BaseCaheItem item = m_cache[iIndex];
                    return item != null && item.m_type == CacheItemType.CornerRegion && ((RoundRegion)item).RoundRadius == round;
                }
                return false;
            }

            /// <summary>
            /// Lets a caller check that a stored index still matches its settings before reusing
            /// it, instead of adding a new reference. Transparent is mapped to Empty as in
            /// BitmapAddRef.
            /// </summary>
            public static bool IsValidBitmap(short iIndex, int round, int thickness, Color border, Color bkgColor)
            {
                if (iIndex >= 0 && iIndex < m_cache.Count)
                {
                    if (bkgColor == Color.Transparent)
                        bkgColor = Color.Empty;
                    BaseCaheItem item = m_cache[iIndex];
                    return item != null && item.m_type == CacheItemType.CornerBitmap && ((CornerBitmapItem)item).Equal(round, thickness, border, bkgColor);
                }
                return false;
            }

            /// <summary>
            /// The same check for triangles; the type must match exactly, as well as the size and
            /// color.
            /// </summary>
            public static bool IsValidTriangle(short iIndex, int width, Color bkgColor, CacheItemType type)
            {
                if (iIndex >= 0 && iIndex < m_cache.Count)
                {
                    if (bkgColor == Color.Transparent)
                        bkgColor = Color.Empty;
                    BaseCaheItem item = m_cache[iIndex];
                    return item != null && item.m_type == type && ((BitmapItem)item).Equal(width, bkgColor);
                }
                return false;
            }

            /// <summary>
            /// Built by the static initializer, so slot 0 exists before any AddRef.
            /// </summary>
            internal static RoundCornerCache m_cache = new RoundCornerCache();
        }
    }
}
