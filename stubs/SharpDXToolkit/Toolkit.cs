// Stand-in for SharpDX.Toolkit.Graphics (the SharpDX 2.x Toolkit, not served for SharpDX 4.x): GraphicsDevice, SpriteBatch,
// SpriteFont, SpriteSortMode and SpriteEffects, with the members 003_ZENLELIXZenvoTia's DX11 text path (Graphics.SharpBatch)
// calls. Text is laid out with GDI+ into a bitmap the size of the first viewport, uploaded as a Direct3D 11 texture and
// blended over the current render target with a full-viewport quad. A font file (.tkb here) is plain text: "family size"
// (size in pixels), e.g. "Arial 16".
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using SharpDX.D3DCompiler;
using SharpDX.Direct3D11;
using D3D = SharpDX.Direct3D11;

namespace SharpDX.Toolkit.Graphics
{
    public enum SpriteSortMode { Deferred, Immediate, Texture, BackToFront, FrontToBack }

    [Flags]
    public enum SpriteEffects { None = 0, FlipHorizontally = 1, FlipVertically = 2 }

    public class GraphicsDevice : IDisposable
    {
        public D3D.Device Device { get; private set; }
        public ViewportF[] Viewports { get; private set; }

        private GraphicsDevice(D3D.Device device) { Device = device; Viewports = new ViewportF[0]; }

        public static GraphicsDevice New(D3D.Device device) { return new GraphicsDevice(device); }

        /// <summary>
        /// This only stores the viewports, whereas the Toolkit's GraphicsDevice also binds them to
        /// the rasterizer at once; here a viewport is bound only inside SpriteBatch.Draw, and only
        /// the first one is used.
        /// </summary>
        public void SetViewports(params ViewportF[] viewports) { Viewports = viewports ?? new ViewportF[0]; }

        public void Dispose() { Device = null; }
    }

    public class SpriteFont : IDisposable
    {
        public Font Font { get; private set; }

        private SpriteFont(Font font) { Font = font; }

        /// <summary>
        /// The Toolkit loads a compiled bitmap font here, but this stub builds a GDI+ Font from the
        /// text, taking the last token as the pixel size and the rest as the family.
        /// </summary>
        public static SpriteFont Load(GraphicsDevice device, string fileName)
        {
            var parts = File.ReadAllText(fileName).Trim().Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
            float size = float.Parse(parts[parts.Length - 1], System.Globalization.CultureInfo.InvariantCulture);
            string family = string.Join(" ", parts.Take(parts.Length - 1));
            return new SpriteFont(new Font(family, size, FontStyle.Regular, GraphicsUnit.Pixel));
        }

        /// <summary>
        /// GDI+ typographic layout gives the size here, where the Toolkit sums the font's glyph
        /// advances, so the measured widths can differ slightly.
        /// </summary>
        public Vector2 MeasureString(string text)
        {
            using (var bmp = new Bitmap(1, 1))
            using (var g = System.Drawing.Graphics.FromImage(bmp))
            {
                SizeF s = g.MeasureString(text ?? "", Font, PointF.Empty, StringFormat.GenericTypographic);
                return new Vector2(s.Width, s.Height);
            }
        }

        public void Dispose() { if (Font != null) { Font.Dispose(); Font = null; } }
    }

    public class SpriteBatch : IDisposable
    {
        private struct Item
        {
            public SpriteFont Font; public string Text; public Vector2 Position; public Color Color;
            public float Rotation; public Vector2 Origin; public Vector2 Scale; public SpriteEffects Effects; public float Depth;
        }

        private const string Hlsl =
            "Texture2D tex : register(t0); SamplerState smp : register(s0);" +
            "struct PS_IN { float4 pos : SV_POSITION; float2 uv : TEXCOORD0; };" +
            "PS_IN VS(uint id : SV_VertexID) { PS_IN o; float2 uv = float2(id & 1, id >> 1); o.uv = uv;" +
            " o.pos = float4(uv.x * 2 - 1, 1 - uv.y * 2, 0, 1); return o; }" +
            "float4 PS(PS_IN i) : SV_TARGET { return tex.Sample(smp, i.uv); }";

        private readonly GraphicsDevice device;
        private readonly List<Item> items;
        private SpriteSortMode sortMode;
        private VertexShader vs;
        private PixelShader ps;
        private BlendState blend;
        private SamplerState sampler;
        private DepthStencilState noDepth;

        public SpriteBatch(GraphicsDevice graphicsDevice, int batchCapacity)
        {
            device = graphicsDevice;
            items = new List<Item>(batchCapacity);
        }

        /// <summary>
        /// Unlike the Toolkit, a second Begin without End does not throw; it discards the queued
        /// strings.
        /// </summary>
        public void Begin(SpriteSortMode sortMode = SpriteSortMode.Deferred)
        {
            this.sortMode = sortMode;
            items.Clear();
        }

        public void DrawString(SpriteFont spriteFont, string text, Vector2 position, Color color)
        {
            DrawString(spriteFont, text, position, color, 0f, Vector2.Zero, new Vector2(1, 1), SpriteEffects.None, 0f);
        }

        public void DrawString(SpriteFont spriteFont, string text, Vector2 position, Color color, float rotation, Vector2 origin,
                               Vector2 scale, SpriteEffects effects, float layerDepth)
        {
            items.Add(new Item { Font = spriteFont, Text = text, Position = position, Color = color, Rotation = rotation,
                                 Origin = origin, Scale = scale, Effects = effects, Depth = layerDepth });
        }

        public void End()
        {
            // When SetViewports was never called, nothing is drawn and the queue stays until the
            // next Begin clears it.
            if (items.Count == 0 || device.Viewports.Length == 0) return;
            ViewportF vp = device.Viewports[0];
            int w = Math.Max(1, (int)vp.Width), h = Math.Max(1, (int)vp.Height);
            // Immediate and Texture keep submission order, and everything is drawn at End, where
            // the Toolkit draws Immediate at once and groups Texture by texture.
            IEnumerable<Item> order = items;
            if (sortMode == SpriteSortMode.BackToFront) order = items.OrderByDescending(i => i.Depth);
            else if (sortMode == SpriteSortMode.FrontToBack) order = items.OrderBy(i => i.Depth);

            using (var bmp = new Bitmap(w, h, PixelFormat.Format32bppPArgb))
            {
                using (var g = System.Drawing.Graphics.FromImage(bmp))
                {
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit;
                    foreach (var it in order)
                    {
                        g.ResetTransform();
                        g.TranslateTransform(it.Position.X, it.Position.Y);
                        g.RotateTransform(it.Rotation * 180f / (float)Math.PI);
                        g.ScaleTransform(it.Scale.X * ((it.Effects & SpriteEffects.FlipHorizontally) != 0 ? -1 : 1),
                                         it.Scale.Y * ((it.Effects & SpriteEffects.FlipVertically) != 0 ? -1 : 1));
                        using (var brush = new SolidBrush(System.Drawing.Color.FromArgb(it.Color.A, it.Color.R, it.Color.G, it.Color.B)))
                            g.DrawString(it.Text ?? "", it.Font.Font, brush, -it.Origin.X, -it.Origin.Y, StringFormat.GenericTypographic);
                    }
                }
                Draw(bmp, vp);
            }
            items.Clear();
        }

        // Blends the premultiplied BGRA bitmap over the bound render target, covering the viewport.
        private void Draw(Bitmap bmp, ViewportF vp)
        {
            var dev = device.Device;
            var ctx = dev.ImmediateContext;
            if (vs == null)
            {
                using (var vsCode = ShaderBytecode.Compile(Hlsl, "VS", "vs_4_0"))
                using (var psCode = ShaderBytecode.Compile(Hlsl, "PS", "ps_4_0"))
                {
                    vs = new VertexShader(dev, vsCode);
                    ps = new PixelShader(dev, psCode);
                }
                var bd = new BlendStateDescription();
                bd.RenderTarget[0].IsBlendEnabled = true;
                bd.RenderTarget[0].SourceBlend = BlendOption.One;
                bd.RenderTarget[0].DestinationBlend = BlendOption.InverseSourceAlpha;
                bd.RenderTarget[0].BlendOperation = BlendOperation.Add;
                bd.RenderTarget[0].SourceAlphaBlend = BlendOption.One;
                bd.RenderTarget[0].DestinationAlphaBlend = BlendOption.InverseSourceAlpha;
                bd.RenderTarget[0].AlphaBlendOperation = BlendOperation.Add;
                bd.RenderTarget[0].RenderTargetWriteMask = ColorWriteMaskFlags.All;
                blend = new BlendState(dev, bd);
                sampler = new SamplerState(dev, SamplerStateDescription.Default());
                var dd = DepthStencilStateDescription.Default();
                dd.IsDepthEnabled = false;
                noDepth = new DepthStencilState(dev, dd);
            }
            var data = bmp.LockBits(new System.Drawing.Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppPArgb);
            try
            {
                var desc = new Texture2DDescription
                {
                    Width = bmp.Width, Height = bmp.Height, MipLevels = 1, ArraySize = 1,
                    Format = SharpDX.DXGI.Format.B8G8R8A8_UNorm, SampleDescription = new SharpDX.DXGI.SampleDescription(1, 0),
                    Usage = ResourceUsage.Immutable, BindFlags = BindFlags.ShaderResource
                };
                using (var tex = new Texture2D(dev, desc, new DataRectangle(data.Scan0, data.Stride)))
                using (var view = new ShaderResourceView(dev, tex))
                {
                    ctx.Rasterizer.SetViewport(vp);
                    ctx.InputAssembler.InputLayout = null;
                    ctx.InputAssembler.PrimitiveTopology = SharpDX.Direct3D.PrimitiveTopology.TriangleStrip;
                    ctx.VertexShader.Set(vs);
                    ctx.GeometryShader.Set(null);
                    ctx.PixelShader.Set(ps);
                    ctx.PixelShader.SetShaderResource(0, view);
                    ctx.PixelShader.SetSampler(0, sampler);
                    ctx.OutputMerger.SetBlendState(blend, null, -1);
                    ctx.OutputMerger.SetDepthStencilState(noDepth, 0);
                    ctx.Draw(4, 0);
                    ctx.PixelShader.SetShaderResource(0, null);
                }
            }
            finally { bmp.UnlockBits(data); }
        }

        public void Dispose()
        {
            if (vs != null) { vs.Dispose(); ps.Dispose(); blend.Dispose(); sampler.Dispose(); noDepth.Dispose(); vs = null; }
        }
    }
}
