/*
 * Each struct is an IEffectMath that maps a progress value t through Function. Apart from
 * LinearFunc, whose a + b*t ends wherever a and b put it, every struct maps 0 to 0 and 1 to 1.
 * Positive forms start slowly, Negative forms end slowly, and the unprefixed forms join both
 * halves at t = 0.5, where they give 0.5.
 */
namespace Renvaren.UIElements.Effects {
    public struct LinearFunc: IEffectMath {	

		float	a;
		float	b;

		public float Function (float t) {
			return a + b*t;
		}

		/// <summary>
		/// With a fixed at 0, the line passes through the origin with slope b.
		/// </summary>
		public LinearFunc(float b) {
			this.a = 0;
			this.b = b;
		}

		public LinearFunc(float a, float b) {
			this.a = a;
			this.b = b;
		}
	}

    public struct PositiveQuadraticFunc: IEffectMath {
		public float Function(float t) {
			return t*t;
		}
	}

    public struct NegativeQuadraticFunc: IEffectMath {
		public float Function(float t) {
			return -t*(t - 2);
		}
	}

    public struct QuadraticFunc: IEffectMath {
	    public float Function(float t) {
            // Doubling t splits the range at 1. Example: t = 0.75 becomes 1.5 and then 0.5 after
            // the shift, giving -0.5*(0.5*-1.5 - 1) = 0.875.
            t = t*2;
		    if (t < 1.0f) 
			    return 0.5f*t*t;
		    else {
				t = t-1;
			    return -0.5f * ((t)*(t-2)- 1);
		    }
	    }
    }

    public struct PositiveCubicFunc: IEffectMath {
		public float Function(float t) {
			return t*t*t;
		}
	}

    public struct NegativeCubicFunc: IEffectMath {
		public float Function(float t) {
			t = t-1;
			return t*t*t+1;
		}
	}

    public struct CubicFunc: IEffectMath {
		public float Function(float t) {
			t = t*2;
			if (t < 1) 
				return 0.5f*t*t*t;
			else {
				t=t-2;
				return 0.5f*(t*t*t + 2);
			}
		}
	}

    public struct PositiveQuarticFunc: IEffectMath {
		public float Function(float t) {
			return t*t*t*t;
		}
	}

    public struct NegativeQuarticFunc: IEffectMath {
		public float Function(float t) {
			t = t-1;
			return -(t*t*t*t- 1);
		}
	}
}
